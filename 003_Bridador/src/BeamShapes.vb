''' <summary>
''' Computes cross-section properties for eight beam shapes, each selected by a negative code and
''' sized by up to four key dimensions A to D: area, centroid, second moments, torsion constant,
''' shear correction factors, extreme-fibre positions and the normal stress at a point. Centroid
''' feeds Shape_Iyy, Shape_Izz and Shape_Iyz, whose results ConvertIToPrinc turns into the principal
''' values returned by Princ_Iyy and Princ_Izz, while PrincipalAngle uses the same three moments.
''' Coords gives corner points measured from a corner of the section's bounding box, and
''' CornerToPrincipalCentroidal moves such a point to principal centroidal axes, the frame
''' NormalStress expects. No state is kept between calls; every function recomputes from its
''' arguments, so one shape code and one dimension set must be passed to every call for a given
''' section.
''' </summary>
Module BeamShapes

    ''' <summary>
    ''' Shape codes are negative; a code not listed here matches no Select Case branch, so property
    ''' functions return 0, ValidateDimensions returns an empty string and Coords leaves its outputs
    ''' untouched.
    ''' </summary>
    Public Const SHAPE_C As Int16 = -1
    Public Const SHAPE_T As Int16 = -2
    Public Const SHAPE_L As Int16 = -3
    Public Const SHAPE_I As Int16 = -4
    Public Const SHAPE_BOX As Int16 = -5
    Public Const SHAPE_RECT As Int16 = -6
    Public Const SHAPE_TUBE As Int16 = -7
    Public Const SHAPE_ROUND_BAR As Int16 = -8

    ''' <summary>
    ''' Takes Y and Z relative to the principal centroidal axes, as CornerToPrincipalCentroidal
    ''' produces from a Coords point, because it uses principal moments without any product term.
    ''' </summary>
    Public Function NormalStress(ByRef Y As Double, '                                                    Y coordinate relative to principal axes
                                 ByRef Z As Double, '                                                    Z coordinate relative to principal axes
                                 ByRef ShapeID As Integer, '                                             Code for shape
                                 ByRef A As Double, '                                                    Key dimension  (See ValidateDimensions method)
                                 ByRef B As Double, '                                                    Key dimension  (See ValidateDimensions method)
                                 ByRef C As Double, '                                                    Key dimension  (See ValidateDimensions method)
                                 ByRef D As Double, '                                                    Key dimension  (See ValidateDimensions method)
                                 ByRef MBy As Double, '                                               Bending moment about y (in Nm)
                                 ByRef MBz As Double, '                                               Bending moment about z (in Nm)
                                 ByRef TensileForce As Double) As Double 'Tensile force (in N) (-ve for compression)

        ' Area and both principal moments are rebuilt from the dimensions on every call, so
        ' computing stress at many points repeats the whole property calculation each time.
        Dim area2 As Double = BeamShapes.Shape_Area(ShapeID, A, B, C, D)
        Dim Iyy As Double = BeamShapes.Princ_Iyy(ShapeID, A, B, C, D)
        Dim Izz As Double = BeamShapes.Princ_Izz(ShapeID, A, B, C, D)
        Return NormalStressNonPreDef(Y, Z, area2, Iyy, Izz, MBy, MBz, TensileForce)
    End Function

    ''' <summary>
    ''' Superposes axial stress and the two bending stresses; with moments in Nm and forces in N,
    ''' dimensions in metres give a result in Pa.
    ''' </summary>
    Public Function NormalStressNonPreDef(ByRef Y As Double, '                                                    Y coordinate relative to principal axes
                                          ByRef Z As Double, '                                                    Z coordinate relative to principal axes
                                          ByRef area As Double, '                                                    Cross-section area
                                          ByRef Iyy As Double, '                                                    Principal second moment of area about y
                                          ByRef Izz As Double, '                                                    Principal second moment of area about z
                                          ByRef MBy As Double, '                                               Bending moment about y (in Nm)
                                          ByRef MBz As Double, '                                               Bending moment about z (in Nm)
                                          ByRef TensileForce As Double) As Double 'Tensile force (in N) (-ve for compression)
        Dim NormalStress As Double = 0
        ' Positive MBy gives tension at positive Z and positive MBz gives compression at positive
        ' Y; for example, MBy = 100, Z = 0.05, Iyy = 1e-5 adds 5e5, and TensileForce = 1000 over
        ' area 0.01 adds 1e5, giving 6e5.
        If Iyy <> 0 Then NormalStress += MBy * Z / Iyy
        If Izz <> 0 Then NormalStress -= MBz * Y / Izz
        ' Each term is skipped when its divisor is zero instead of dividing, so an unknown shape,
        ' whose area and moments are all 0, yields a stress of 0.
        If area <> 0 Then NormalStress += TensileForce / area
        Return NormalStress
    End Function

    ''' <summary>
    ''' Returns an empty string when the dimensions are acceptable for the shape, otherwise one
    ''' message.
    ''' </summary>
    Public Function ValidateDimensions(ByRef ShapeID As Integer, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double) As String
        Dim Err As String = ""
        ' Checks within a shape run in order and each failing check overwrites Err, so the message
        ' returned belongs to the last rule broken; C shape A=10, B=5, C=3, D=4 fails only b >= 2c
        ' and returns that message.
        Select Case ShapeID
            Case SHAPE_C
                If A <= 0 Or B <= 0 Or C <= 0 Or D <= 0 Then Err = "Dimensions must be greater than zero"
                If B < 2 * C Then Err = "Dimension b cannot be less than 2c"
                If A < D Then Err = "Dimension a cannot be less than d"
                ' Keeps c and d within a factor of two of each other: c=3, d=7 fails because 7 >
                ' 6, while c=3, d=6 passes.
                If D > 2 * C Or C > 2 * D Then Err = "Dimensions c and d cannot differ by more than a factor of 2"
            Case SHAPE_T
                If A <= 0 Or B <= 0 Or C <= 0 Or D <= 0 Then Err = "Dimensions must be greater than zero"
                If A < B Then Err = "Dimension a cannot be less than b"
                If A < C Then Err = "Dimension a cannot be less than c"
                If D < B Then Err = "Dimension d cannot be less than b"
            Case SHAPE_L
                ' The L shape is checked on A, B and C only; D plays no part in its other formulas
                ' either.
                If A <= 0 Or B <= 0 Or C <= 0 Then Err = "Dimensions must be greater than zero"
                If A < C Then Err = "Dimension a cannot be less than c"
                If B < 2 * C Then Err = "Dimension b cannot be less than 2c"
            Case SHAPE_I
                If A <= 0 Or B <= 0 Or C <= 0 Or D <= 0 Then Err = "Dimensions must be greater than zero"
                If B < D Then Err = "Dimension b cannot be less than d"
                If B < C Then Err = "Dimension b cannot be less than c"
                If A < 2 * C + D Then Err = "Dimension a cannot be less than 2c+d"
            Case SHAPE_BOX
                If A <= 0 Or B <= 0 Or C <= 0 Then Err = "Dimensions must be greater than zero"
                If A < 2 * C Then Err = "Dimension a cannot be less than 2c"
                If B < 2 * C Then Err = "Dimension b cannot be less than 2c"
            Case SHAPE_RECT
                If A <= 0 Or B <= 0 Then Err = "Dimensions must be greater than zero"
            Case SHAPE_TUBE
                ' A is the outer radius and B the inner one; B is only required not to exceed A,
                ' so B = 0 is accepted and gives a solid bar.
                If A <= 0 Then Err = "Dimensions must be greater than zero"
                If A < B Then Err = "Dimension a cannot be less than b"
            Case SHAPE_ROUND_BAR
                If A <= 0 Then Err = "Dimensions must be greater than zero"
        End Select
        ValidateDimensions = Err
    End Function

    ''' <summary>
    ''' Returns one extreme-fibre coordinate along Y, measured from the centroid, for PointID 1
    ''' (negative side) or 2 (positive side); any other PointID, and the C and L shapes, give 0.
    ''' </summary>
    Public Function CoordPlane(ByRef PointID As Integer, ByRef ShapeID As Integer, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double) As Double
        Dim TempY As Double, TempZ As Double, Coord As Double
        ' Only the T branch uses the centroid, because its Y extents are unequal about it; the
        ' other listed shapes are symmetric, so the result is half the Y extent.
        BeamShapes.Centroid(ShapeID, A, B, C, D, TempY, TempZ)
        Select Case ShapeID
            ' The T section spans Y from 0 to D + C, so the fibres lie at -CentY and D + C -
            ' CentY.
            Case SHAPE_T
                Select Case PointID
                    Case 1
                        Coord = -TempY
                    Case 2
                        Coord = D + C - TempY
                End Select
            Case SHAPE_I
                Select Case PointID
                    Case 1
                        Coord = -A / 2
                    Case 2
                        Coord = +A / 2
                End Select
            Case SHAPE_BOX
                Select Case PointID
                    Case 1
                        Coord = -A / 2
                    Case 2
                        Coord = +A / 2
                End Select
            Case SHAPE_RECT
                Select Case PointID
                    Case 1
                        Coord = -A / 2
                    Case 2
                        Coord = +A / 2
                End Select
            ' For tubes and bars A is the radius, so the extremes are at plus and minus A rather
            ' than A/2.
            Case SHAPE_TUBE
                Select Case PointID
                    Case 1
                        Coord = -A
                    Case 2
                        Coord = +A
                End Select
            Case SHAPE_ROUND_BAR
                Select Case PointID
                    Case 1
                        Coord = -A
                    Case 2
                        Coord = +A
                End Select
            Case Else
                Coord = 0
        End Select
        CoordPlane = Coord
    End Function

    ''' <summary>
    ''' Gives four characteristic points with the origin at a corner of the bounding box, the same
    ''' frame Centroid uses; a PointID outside 1 to 4 leaves YVal and ZVal as the caller passed
    ''' them.
    ''' </summary>
    Public Sub Coords(ByRef PointID As Integer, ByRef ShapeID As Integer, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double, ByRef YVal As Double, ByRef ZVal As Double)
        Select Case ShapeID
            Case SHAPE_C
                Select Case PointID
                    Case 1
                        YVal = 0
                        ZVal = A
                    Case 2
                        YVal = 0
                        ZVal = 0
                    Case 3
                        YVal = B
                        ZVal = 0
                    Case 4
                        YVal = B
                        ZVal = A
                End Select
            ' Points 1 and 2 are the edges of the stem of width B, centred on Z = A/2; points 3
            ' and 4 are the outer corners of the flange at Y = D + C.
            Case SHAPE_T
                Select Case PointID
                    Case 1
                        YVal = 0
                        ZVal = A / 2 + B / 2
                    Case 2
                        YVal = 0
                        ZVal = A / 2 - B / 2
                    Case 3
                        YVal = D + C
                        ZVal = 0
                    Case 4
                        YVal = D + C
                        ZVal = A
                End Select
            Case SHAPE_L
                Select Case PointID
                    Case 1
                        YVal = 0
                        ZVal = A
                    Case 2
                        YVal = 0
                        ZVal = 0
                    Case 3
                        YVal = B
                        ZVal = A - C
                    Case 4
                        YVal = B
                        ZVal = A
                End Select
            Case SHAPE_I
                Select Case PointID
                    Case 1
                        YVal = 0
                        ZVal = B
                    Case 2
                        YVal = 0
                        ZVal = 0
                    Case 3
                        YVal = A
                        ZVal = 0
                    Case 4
                        YVal = A
                        ZVal = B
                End Select
            Case SHAPE_BOX
                Select Case PointID
                    Case 1
                        YVal = 0
                        ZVal = B
                    Case 2
                        YVal = 0
                        ZVal = 0
                    Case 3
                        YVal = A
                        ZVal = 0
                    Case 4
                        YVal = A
                        ZVal = B
                End Select
            Case SHAPE_RECT
                Select Case PointID
                    Case 1
                        YVal = 0
                        ZVal = B
                    Case 2
                        YVal = 0
                        ZVal = 0
                    Case 3
                        YVal = A
                        ZVal = 0
                    Case 4
                        YVal = A
                        ZVal = B
                End Select
            ' Round shapes are placed in a 2A square with their centre at (A, A); points 1 to 4
            ' are the top, left, bottom and right of the outer circle.
            Case SHAPE_TUBE
                Select Case PointID
                    Case 1
                        YVal = A
                        ZVal = 2 * A
                    Case 2
                        YVal = 0
                        ZVal = A
                    Case 3
                        YVal = A
                        ZVal = 0
                    Case 4
                        YVal = 2 * A
                        ZVal = A
                End Select
            Case SHAPE_ROUND_BAR
                Select Case PointID
                    Case 1
                        YVal = A
                        ZVal = 2 * A
                    Case 2
                        YVal = 0
                        ZVal = A
                    Case 3
                        YVal = A
                        ZVal = 0
                    Case 4
                        YVal = 2 * A
                        ZVal = A
                End Select

        End Select

    End Sub

    ''' <summary>
    ''' Expects CoordY and CoordZ in the Coords frame and overwrites them with coordinates on the
    ''' principal centroidal axes.
    ''' </summary>
    Public Sub CornerToPrincipalCentroidal(ShapeID As Integer, A As Double, B As Double, C As Double, D As Double, ByRef CoordY As Double, ByRef CoordZ As Double)
        Dim CentY As Double
        Dim CentZ As Double
        ' Shifting by the centroid first puts the rotation centre at the centroid; for a rectangle
        ' A=2, B=4, point 3 (2, 0) becomes (1, -2), and with a zero principal angle it stays
        ' there.
        Centroid(ShapeID, A, B, C, D, CentY, CentZ)
        CoordY = CoordY - CentY
        CoordZ = CoordZ - CentZ
        ' The point is turned into polar form so the principal angle can be subtracted from its
        ' angle.
        Dim Rad As Double = Math.Sqrt(CoordY ^ 2 + CoordZ ^ 2)
        Dim Theta As Double
        If Rad > 0 Then
            ' Both branches define Theta so that, with zero rotation, Rad*Sin(Theta) gives back
            ' CoordY and -Rad*Cos(Theta) gives back CoordZ; the split on the sign of CoordY
            ' recovers the half-plane that Asin alone cannot tell apart.
            If CoordY >= 0 Then
                Theta = Math.PI / 2 + Math.Asin(CoordZ / Rad)
            Else
                Theta = Math.PI * 3 / 2 - Math.Asin(CoordZ / Rad)
            End If
        Else
            Theta = 0
        End If
        ' Subtracting the angle from PrincipalAngle rotates the point into the principal frame;
        ' shapes with a zero product moment come out only translated.
        Theta = Theta - PrincipalAngle(ShapeID, A, B, C, D)
        CoordY = Rad * Math.Sin(Theta)
        CoordZ = -Rad * Math.Cos(Theta)
    End Sub

    ''' <summary>
    ''' Replaces the centroidal moments with the eigenvalues of the 2x2 inertia tensor; Iyz is read
    ''' but not changed. Example: Iyy=5, Izz=3, Iyz=sqrt(3) give mean 4 and half-range 2, so 6 and
    ''' 2.
    ''' </summary>
    Private Sub ConvertIToPrinc(ByRef Iyy As Double, ByRef Izz As Double, ByRef Iyz As Double)
        Dim Ix As Double = (Iyy + Izz) / 2 + Math.Sqrt((Iyy - Izz) ^ 2 + 4 * Iyz ^ 2) / 2
        Dim Iy As Double = (Iyy + Izz) / 2 - Math.Sqrt((Iyy - Izz) ^ 2 + 4 * Iyz ^ 2) / 2
        ' The larger principal value goes to whichever axis was larger before, so Iyz = 0 leaves
        ' both values as they were; equal inputs take the Else branch, which gives Iyy the smaller
        ' value.
        If Iyy > Izz Then
            Iyy = Ix
            Izz = Iy
        Else
            Iyy = Iy
            Izz = Ix
        End If
    End Sub


    ''' <summary>
    ''' Returns the centroid in the Coords frame, with the origin at a corner of the bounding box.
    ''' </summary>
    Private Sub Centroid(ByVal ShapeID As Integer, ByVal A As Double, ByVal B As Double, ByVal C As Double, ByVal D As Double, ByRef CentY As Double, ByRef CentZ As Double)
        Select Case ShapeID
            Case SHAPE_C
                CentY = B / 2
                ' The C is symmetric about Y = B/2; for Z, the first moments of both flanges (A by
                ' C) and of the web ((B - 2C) by D, lying along Z = A) are taken from Z = A, then
                ' divided by the area and subtracted from A.
                CentZ = A - (A ^ 2 * C + D ^ 2 / 2 * (B - C * 2)) / Shape_Area(ShapeID, A, B, C, D)
            Case SHAPE_T
                ' The stem, B by D, has its centroid at Y = D/2 and the flange, A by C, at Y = D +
                ' C/2; the section is symmetric about Z = A/2.
                CentY = (((C / 2 + D) * A * C) + (D / 2 * B * D)) / Shape_Area(ShapeID, A, B, C, D)
                CentZ = A / 2
            Case SHAPE_L
                ' Splits the L into a leg A by C along Z at Y = 0 to C, and a leg (B - C) by C
                ' along Y from C to B, sitting at Z = A - C to A.
                CentY = (C ^ 2 / 2 * A + (B + C) / 2 * (B - C) * C) / Shape_Area(ShapeID, A, B, C, D)
                CentZ = (A ^ 2 / 2 * C + C * (A - C / 2) * (B - C)) / Shape_Area(ShapeID, A, B, C, D)
            Case SHAPE_I
                CentY = A / 2
                CentZ = B / 2
            Case SHAPE_BOX
                CentY = A / 2
                CentZ = B / 2
            Case SHAPE_RECT
                CentY = A / 2
                CentZ = B / 2
            Case SHAPE_TUBE
                CentY = A
                CentZ = A
            Case SHAPE_ROUND_BAR
                CentY = A
                CentZ = A
        End Select
        ' For C, T and L the centroid is divided by Shape_Area, which is zero when the dimensions
        ' are zero; a coordinate the helper flags is set to 0 so later subtractions stay numeric.
        If (CommonUtilities.IsNaNOrInfinity(CentY)) Then
            CentY = 0
        End If
        If (CommonUtilities.IsNaNOrInfinity(CentZ)) Then
            CentZ = 0
        End If

    End Sub

    ''' <summary>
    ''' Moment about the Y axis, so each rectangle contributes its width in Y times its Z extent
    ''' cubed over 12, plus the parallel-axis term for its offset in Z from CentZ.
    ''' </summary>
    Private Function Shape_Iyy(ByVal ShapeID As Integer, ByVal A As Double, ByVal B As Double, ByVal C As Double, ByVal D As Double) As Double
        Dim Iyy As Double, CentY As Double, CentZ As Double
        Centroid(ShapeID, A, B, C, D, CentY, CentZ)
        Select Case ShapeID
            Case SHAPE_C
                ' Two flanges, each C wide and A tall, offset by A/2 - CentZ, plus the web (B -
                ' 2C) by D, whose centre lies D/2 below Z = A.
                Iyy = 2 * (C * A ^ 3 / 12 + A * C * (A / 2 - CentZ) ^ 2) + _
                      (B - 2 * C) * D ^ 3 / 12 + _
                      (B - 2 * C) * D * (D / 2 - (A - CentZ)) ^ 2
            Case SHAPE_T
                ' Both parts of the T are centred at Z = A/2, which is also CentZ, so no
                ' parallel-axis terms are needed.
                Iyy = D * B ^ 3 / 12 + C * A ^ 3 / 12
            Case SHAPE_L
                Iyy = C * A ^ 3 / 12 + A * C * (A / 2 - CentZ) ^ 2 + _
                      (B - C) * C ^ 3 / 12 + C * (B - C) * (C / 2 - (A - CentZ)) ^ 2
            Case SHAPE_I
                Iyy = C * B ^ 3 / 6 + (A - 2 * C) * D ^ 3 / 12
            Case SHAPE_BOX
                ' Box moments are the solid outer rectangle minus the hollow inner one, which is
                ' smaller by 2C in each direction.
                Iyy = A * B ^ 3 / 12 - (A - 2 * C) * (B - 2 * C) ^ 3 / 12
            Case SHAPE_RECT
                Iyy = A * B ^ 3 / 12
            Case SHAPE_TUBE
                Iyy = Math.PI / 4 * (A ^ 4 - B ^ 4)
            Case SHAPE_ROUND_BAR
                Iyy = Math.PI / 4 * A ^ 4
        End Select
        Shape_Iyy = Iyy
    End Function

    ''' <summary>
    ''' Same method as Shape_Iyy but about the Z axis, so Y extents are cubed and offsets are taken
    ''' from CentY.
    ''' </summary>
    Private Function Shape_Izz(ByRef ShapeID As Integer, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double) As Double
        Dim Izz As Double, CentY As Double, CentZ As Double
        Centroid(ShapeID, A, B, C, D, CentY, CentZ)
        Select Case ShapeID
            Case SHAPE_C
                ' Each flange's centre sits B/2 - C/2 from the symmetry line Y = B/2, and the web
                ' is centred on that line.
                Izz = 2 * (A * C ^ 3 / 12 + A * C * ((B / 2) - C / 2) ^ 2) + _
                      D * (B - 2 * C) ^ 3 / 12
            Case SHAPE_T
                Izz = B * D ^ 3 / 12 + B * D * (D / 2 - CentY) ^ 2 + _
                      A * C ^ 3 / 12 + A * C * (C / 2 + D - CentY) ^ 2
            Case SHAPE_L
                Izz = (A - C) * C ^ 3 / 12 + (A - C) * C * (C / 2 - CentY) ^ 2 + _
                      C * B ^ 3 / 12 + C * B * (B / 2 - CentY) ^ 2
            Case SHAPE_I
                Izz = D * (A - 2 * C) ^ 3 / 12 + _
                      2 * (B * C ^ 3 / 12 + B * C * (A / 2 - C / 2) ^ 2)
            Case SHAPE_BOX
                Izz = B * A ^ 3 / 12 - (B - 2 * C) * (A - 2 * C) ^ 3 / 12
            Case SHAPE_RECT
                Izz = B * A ^ 3 / 12
            Case SHAPE_TUBE
                Izz = Math.PI / 4 * (A ^ 4 - B ^ 4)
            Case SHAPE_ROUND_BAR
                Izz = Math.PI / 4 * A ^ 4
        End Select
        Shape_Izz = Izz
    End Function

    ''' <summary>
    ''' Product of inertia about the centroid; each shape listed, except L, is given 0 here.
    ''' </summary>
    Private Function Shape_Iyz(ByRef ShapeID As Integer, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double) As Double
        Dim Iyz As Double, CentY As Double, CentZ As Double
        Centroid(ShapeID, A, B, C, D, CentY, CentZ)
        Select Case ShapeID
            Case SHAPE_C
                Iyz = 0
            Case SHAPE_T
                Iyz = 0
            Case SHAPE_L
                ' Each leg of the L adds its area times its Y and Z offsets from the centroid; a
                ' rectangle has no product term about its own centre.
                Iyz = (C / 2 - CentY) * (A / 2 - CentZ) * A * C + (B / 2 + C / 2 - CentY) * (A - C / 2 - CentZ) * (B - C) * C
            Case SHAPE_I
                Iyz = 0
            Case SHAPE_BOX
                Iyz = 0
            Case SHAPE_RECT
                Iyz = 0
            Case SHAPE_TUBE
                Iyz = 0
            Case SHAPE_ROUND_BAR
                Iyz = 0
        End Select
        Shape_Iyz = Iyz
    End Function

    ''' <summary>
    ''' Both principal functions recompute all three moments, and with them the centroid three
    ''' times; Princ_Iyy keeps the value ConvertIToPrinc leaves in Iyy.
    ''' </summary>
    Public Function Princ_Iyy(ByRef ShapeID As Integer, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double) As Double
        Dim Iyy As Double = Shape_Iyy(ShapeID, A, B, C, D)
        Dim Izz As Double = Shape_Izz(ShapeID, A, B, C, D)
        Dim Iyz As Double = Shape_Iyz(ShapeID, A, B, C, D)
        ConvertIToPrinc(Iyy, Izz, Iyz)
        Return Iyy
    End Function

    ''' <summary>
    ''' Same calculation as Princ_Iyy, keeping the principal value left in Izz.
    ''' </summary>
    Public Function Princ_Izz(ByRef ShapeID As Integer, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double) As Double
        Dim Iyy As Double = Shape_Iyy(ShapeID, A, B, C, D)
        Dim Izz As Double = Shape_Izz(ShapeID, A, B, C, D)
        Dim Iyz As Double = Shape_Iyz(ShapeID, A, B, C, D)
        ConvertIToPrinc(Iyy, Izz, Iyz)
        Return Izz
    End Function

    ''' <summary>
    ''' Torsion constant; thin-walled shapes add a per-rectangle term a*b^3*(1/3 - 0.21*(b/a)*(1 -
    ''' b^4/(12a^4))) for each part and a kJ*r^4 term for each junction.
    ''' </summary>
    Public Function Shape_J(ByRef ShapeID As Integer, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double) As Double
        Dim J As Double
        ' If validation fails the function exits before J is assigned, so the result is 0.
        If ValidateDimensions(ShapeID, A, B, C, D) <> "" Then Exit Function
        Select Case ShapeID
            ' The thicker of flange (C) and web (D) is treated as running through the junction;
            ' one flange, half the web and one junction are summed, then doubled because the C is
            ' symmetric about Y = B/2.
            Case SHAPE_C
                Dim a2 As Double, b2 As Double, c2 As Double, d2 As Double 'leg dominant and non-dominant notation.
                If C > D Then
                    a2 = A : b2 = C 'leg dominant
                    c2 = B / 2 - C 'leg dominant
                    d2 = D
                Else
                    a2 = B / 2 : b2 = D 'leg non-dominant
                    c2 = A - D 'leg non-dominant
                    d2 = C
                End If
                Dim J_ac As Double
                ' The full-rectangle term uses 12 and 0.21; the half-length pieces below use 192
                ' and 0.105 in the same formula.
                J_ac = 1 - b2 ^ 4 / (12 * a2 ^ 4)
                J_ac = 1 / 3 - 0.21 * b2 / a2 * J_ac
                J_ac = a2 * b2 ^ 3 * J_ac

                Dim J_cc As Double
                J_cc = 1 - d2 ^ 4 / (192 * c2 ^ 4)
                J_cc = 1 / 3 - 0.105 * d2 / c2 * J_cc
                J_cc = c2 * d2 ^ 3 * J_cc

                Dim kJ As Double = d2 / b2 * 0.07
                ' Junction size from both thicknesses; with b2 = d2 = 1 it is 2*(2 - sqrt(2)),
                ' about 1.172, the same factor the L case applies to C.
                Dim r As Double = 2 * (d2 + b2 - Math.Sqrt(2 * b2 * d2))
                J = 2 * (J_ac + J_cc + kJ * r ^ 4)

            Case SHAPE_T
                Dim J_ac As Double
                J_ac = 1 - C ^ 4 / (12 * A ^ 4)
                J_ac = 1 / 3 - 0.21 * C / A * J_ac
                J_ac = A * C ^ 3 * J_ac

                Dim J_cc As Double
                J_cc = 1 - B ^ 4 / (192 * D ^ 4)
                J_cc = 1 / 3 - 0.105 * B / D * J_cc
                J_cc = D * B ^ 3 * J_cc

                Dim smaller As Double
                Dim larger As Double

                If C < B Then
                    smaller = C
                    larger = B
                Else
                    smaller = B
                    larger = C
                End If

                Dim kJ As Double
                kJ = smaller / larger * 0.15
                Dim r As Double
                ' For a stem thinner than 2C the junction term is C + B^2/(4C); with C=2, B=3 that
                ' is 2 + 9/8 = 3.125, otherwise r is B.
                If B < 2 * C Then
                    r = C + B ^ 2 / (4 * C)
                Else
                    r = B
                End If

                J = J_ac + J_cc + kJ * r ^ 4

            Case SHAPE_L
                Dim J_ac As Double
                J_ac = 1 - C ^ 4 / (12 * A ^ 4)
                J_ac = 1 / 3 - 0.21 * C / A * J_ac
                J_ac = A * C ^ 3 * J_ac

                Dim J_cc As Double
                J_cc = 1 - C ^ 4 / (192 * (B - C) ^ 4)
                J_cc = 1 / 3 - 0.105 * C / (B - C) * J_cc
                J_cc = (B - C) * C ^ 3 * J_cc

                Dim kJ As Double = 0.07
                ' An L has equal leg thicknesses, so kJ is fixed and r scales with C alone.
                Dim r As Double = (4 - 2 * Math.Sqrt(2)) * C
                J = J_ac + J_cc + kJ * r ^ 4

            Case SHAPE_I
                Dim J_ac As Double
                J_ac = 1 - C ^ 4 / (12 * B ^ 4)
                J_ac = 1 / 3 - 0.21 * C / B * J_ac
                J_ac = B * C ^ 3 * J_ac

                Dim J_cc As Double
                ' The web is computed as a plain thin strip, (A - 2C)*D^3/3, and the two flange
                ' terms and two junctions are then added.
                J_cc = 1 / 3 * (A - 2 * C) * D ^ 3

                Dim smaller As Double
                Dim larger As Double

                If C < D Then
                    smaller = C
                    larger = D
                Else
                    smaller = D
                    larger = C
                End If

                Dim kJ As Double = smaller / larger * 0.15

                Dim r As Double
                If D < 2 * C Then
                    r = C + D ^ 2 / (4 * C)
                Else
                    r = D
                End If

                J = 2 * J_ac + J_cc + 2 * kJ * r ^ 4

            Case SHAPE_BOX
                ' Closed-section formula on the wall's median line, which measures A - C by B - C;
                ' for A=B=10, C=1 it gives 2*1*81*81/18 = 729.
                Dim two_b_c_d As Double = A * C + B * C - 2 * C ^ 2
                J = 2 * (C ^ 2) * ((A - C) ^ 2) * ((B - C) ^ 2) / two_b_c_d

            Case SHAPE_RECT
                Dim longSide As Double
                Dim shortSide As Double

                ' The formula needs the long side in the ratio; A=4, B=1 gives 1/3 - 0.21*0.25*(1
                ' - 1/3072), about 0.2809, so J is about 1.123.
                If A > B Then
                    longSide = A
                    shortSide = B
                Else
                    longSide = B
                    shortSide = A
                End If

                Dim J_ccc As Double
                J_ccc = shortSide ^ 4 / (12 * longSide ^ 4)
                J_ccc = 1 - J_ccc
                J_ccc = 1 / 3 - 0.21 * shortSide / longSide * J_ccc

                J = longSide * shortSide ^ 3 * J_ccc

            Case SHAPE_TUBE
                ' Polar moment of an annulus with outer radius A and inner radius B.
                J = Math.PI * (A ^ 4 - B ^ 4) / 2
            Case SHAPE_ROUND_BAR
                J = Math.PI * A ^ 4 / 2
        End Select
        Shape_J = J
    End Function

    ''' <summary>
    ''' Sum of the rectangles used by Centroid; for the box, the two A-long walls are counted in
    ''' full and the other two walls are shortened by 2C so the corners are not counted twice.
    ''' </summary>
    Public Function Shape_Area(ByRef ShapeID As Integer, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double) As Double
        Dim ret As Double
        Select Case ShapeID
            Case SHAPE_C
                ret = 2 * A * C + (B - 2 * C) * D
            Case SHAPE_T
                ret = A * C + B * D
            Case SHAPE_L
                ret = A * C + (B - C) * C
            Case SHAPE_I
                ret = (A - 2 * C) * D + 2 * B * C
            Case SHAPE_BOX
                ret = 2 * A * C + 2 * (B - 2 * C) * C
            Case SHAPE_RECT
                ret = A * B
            Case SHAPE_TUBE
                ' A and B are radii here, so the tube area is the outer disc minus the inner one.
                ret = Math.PI * A ^ 2 - Math.PI * B ^ 2
            Case SHAPE_ROUND_BAR
                ret = Math.PI * A ^ 2
        End Select
        Shape_Area = ret
    End Function

    ''' <summary>
    ''' Angle from the original axes to the principal axes, in radians; when Iyz is 0 no rotation is
    ''' needed and 0 is returned before any division.
    ''' </summary>
    Public Function PrincipalAngle(ByRef ShapeID As Integer, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double) As Double
        Dim Iyy As Double = Shape_Iyy(ShapeID, A, B, C, D)
        Dim Izz As Double = Shape_Izz(ShapeID, A, B, C, D)
        Dim Iyz As Double = Shape_Iyz(ShapeID, A, B, C, D)
        If Iyz = 0 Then Return 0
        ' Equal moments with a nonzero product put the principal axes at 45 degrees; otherwise
        ' half the arctangent gives an angle between -pi/4 and pi/4.
        If (Iyy - Izz = 0) Then
            Return Math.PI / 4
        Else
            Return Math.Atan(-2 * Iyz / (Iyy - Izz)) / 2
        End If
    End Function

    ''' <summary>
    ''' Returns a size measure from sums of extents, not a measured distance; unknown codes give 0.
    ''' </summary>
    Public Function MaximumRadius(ByVal shapeId As Integer, ByVal A As Double, ByVal B As Double, ByVal C As Double, ByVal D As Double) As Double
        Select Case shapeId
            Case SHAPE_C
                Return A + B
            Case SHAPE_T
                Return A + D + C
            Case SHAPE_L
                Return A + B
            Case SHAPE_I
                Return (A + B) / 2
            ' (A + B)/2 is never below the half-diagonal sqrt(A^2 + B^2)/2; a 3 by 4 rectangle
            ' gives 3.5 against 2.5.
            Case SHAPE_BOX, SHAPE_RECT
                Return (A + B) / 2
            Case SHAPE_TUBE, SHAPE_ROUND_BAR
                Return A
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Shear correction factor for shear along Y; the thin-walled shapes use closed forms in the
    ''' ratio ka of flange to web area terms, while the solid and round shapes return constants or a
    ''' ratio formula directly.
    ''' </summary>
    Public Function ShearFactorY(ByRef ShapeID As Integer, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double) As Double
        Dim k_inst As Double
        Select Case ShapeID
            Case SHAPE_C
                ' For the C, ka compares both flanges, each of height A - D/2 and thickness C,
                ' with the web length B - C times D, and z is the ratio of those lengths.
                Dim ka As Double = 2 * (A - D / 2) * C / ((B - C) * D)
                Dim z As Double = (A - D / 2) / (B - C)
                k_inst = 10 * (1 + 3 * ka) ^ 2 / _
                    (12 + 72 * ka + 150 * ka ^ 2 + 90 * ka ^ 3 + _
                    120 * z ^ 2 * (ka + ka ^ 2))
            Case SHAPE_T
                Dim b_dash As Double = D + C / 2
                ' b_dash is the distance between the stem's centre and the flange's mid-thickness,
                ' n_b is A over b_dash, and ka compares the flange area A*C with b_dash*B.
                Dim n_b As Double = A / b_dash
                Dim ka As Double = A * C / (b_dash * B)
                k_inst = 10 * (1 + 4 * ka) ^ 2 / _
                   (12 + 96 * ka + 276 * ka ^ 2 + 192 * ka ^ 3 + _
                   30 * n_b ^ 2 * (ka + ka ^ 2))
            Case SHAPE_L
                Dim kZ As Double = 0
                ShearFactorL(ShapeID, A, B, C, k_inst, kZ)
            Case SHAPE_I
                Dim b_dash As Double = A - C
                Dim n_b As Double = B / b_dash
                Dim ka As Double = 2 * B * C / (b_dash * D)
                k_inst = 10 * (1 + 3 * ka) ^ 2 / _
                   (12 + 72 * ka + 150 * ka ^ 2 + 90 * ka ^ 3 + _
                   30 * n_b ^ 2 * (ka + ka ^ 2))
            Case SHAPE_BOX
                ' For the box, ka is (B - 2C)/A; ka = 1 gives 10*16/(324 + 60), about 0.417.
                Dim b_dash As Double = (B - 2 * C) / A
                Dim ka As Double = b_dash
                k_inst = 10 * (1 + 3 * ka) ^ 2 / _
                (12 + 72 * ka + 150 * ka ^ 2 + 90 * ka ^ 3 + _
                10 * b_dash ^ 2 * (3 * ka + 3 * ka ^ 2))
            Case SHAPE_RECT
                ' A solid rectangle uses 5/6 in both directions.
                Return 0.8333333333333334
            Case SHAPE_TUBE
                ' l is the ratio of inner to outer radius: l = 0 gives 6/7, the solid-bar value,
                ' and l near 1 tends to 24/48 = 0.5.
                Dim l As Double = B / A
                Return 6 * (1 + l ^ 2) ^ 2 / (7 * (1 + l ^ 2) ^ 2 + 20 * l ^ 2)
            Case SHAPE_ROUND_BAR
                Return 6 / 7
            Case Else
                Return 0
        End Select
        Return k_inst
    End Function

    ''' <summary>
    ''' Shear correction factor for shear along Z; shapes whose factor does not depend on direction
    ''' defer to ShearFactorY.
    ''' </summary>
    Public Function ShearFactorZ(ByRef ShapeID As Integer, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double) As Double
        Dim k_inst As Double
        Select Case ShapeID
            Case SHAPE_C
                Dim ka As Double = 2 * (A - D / 2) * C / ((B - C) * D)
                Dim z As Double = (A - D / 2) / (B - C)
                k_inst = 5 * ka * z ^ 2 * (ka + 4) ^ 2 / (3 * (1 + ka) * _
                    (2 * z ^ 2 * (ka ^ 2 + 7 * ka + 16) + 5 * ka))
            Case SHAPE_T
                Dim I_2o As Double = A * C
                Dim A2 As Double = Shape_Area(ShapeID, A, B, C, D)
                Return 5 / 6 * I_2o / A2
            Case SHAPE_L
                Dim kY As Double = 0
                ShearFactorL(ShapeID, A, B, C, kY, k_inst)
            Case SHAPE_I
                Dim I_2o As Double = 2 * B * C
                Dim A2 As Double = Shape_Area(ShapeID, A, B, C, D)
                Return 5 / 6 * I_2o / A2
            Case SHAPE_BOX
                ' A and B are swapped so the box is read in the other direction; k_inst, still 0,
                ' sits in D's place, and the box branch of ShearFactorY does not read D.
                Return ShearFactorY(ShapeID, B, A, C, k_inst)
            Case SHAPE_RECT
                Return ShearFactorY(ShapeID, A, B, C, D)
            Case SHAPE_TUBE
                Return ShearFactorY(ShapeID, A, B, C, D)
            Case SHAPE_ROUND_BAR
                Return ShearFactorY(ShapeID, A, B, C, D)
            Case Else
                Return 0
        End Select
        Return k_inst
    End Function

    ''' <summary>
    ''' Computes both L factors in one pass and returns them through kY and kZ; only the ratio of
    ''' the shorter to the longer of A and B enters the formulas.
    ''' </summary>
    Private Sub ShearFactorL(ByRef ShapeID As Integer, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef kY As Double, ByRef kZ As Double)
        'See: A Primer on Finite Element Methods, 2nd Edition by J.N. Reddy, illustrative example 17.10
        'Calculates the shear factor for both Y and Z direction
        '...A and B terminology for L-beam is switched from the Reddy approach; hence the terms used are, A = B/A and B = A/B
        Dim r As Double


        ' r is at most 1 whichever of A and B is larger, so the two factors depend only on the leg
        ' ratio.
        If A > B Then
            r = B / A
        Else
            r = A / B
        End If

        Dim a11 As Double = (1 + 4 * r)
        Dim a22 As Double = (r ^ 3) * (r + 4)
        Dim a12 As Double = r ^ 2

        Dim b11 As Double = (1 + 6 * r + 10 * (r ^ 2))
        Dim b22 As Double = (r ^ 4) * ((r ^ 2) + 6 * r + 10)
        Dim b12 As Double = r ^ 2

        Dim c11 As Double = r ^ 2
        Dim c22 As Double = r ^ 2

        ' d is the spread between the two eigenvalues l1 and l2 of the coefficient pair a11 and
        ' a22.
        Dim d As Double = Math.Sqrt(((a11 - a22) ^ 2) + 36 * r ^ 4)

        Dim l1 As Double = 0.5 * (a11 + a22 + d)
        Dim l2 As Double = 0.5 * (a11 + a22 - d)

        ' v shifts the mean of b11 and b22 to give u1 and u2; with r = 1, d = 6, l1 = 8, l2 = 2, v
        ' = 15, u1 = 32, u2 = 2, and both factors come out as 5/12.
        Dim v As Double = 0.5 * (b11 - b22) * (a11 - a22) + 15 * (r ^ 4) * (1 + 4 * r + r ^ 2)
        v = v / d

        Dim u1 As Double = (b11 + b22) / 2 + v
        Dim u2 As Double = (b11 + b22) / 2 - v

        Dim kY_J_filler As Double = (5 * (l2 ^ 2)) / (6 * ((1 + r) ^ 2) * u2)
        Dim kZ_J_filler As Double = (5 * (l1 ^ 2)) / (6 * ((1 + r) ^ 2) * u1)
        ' The sign of the principal angle decides which factor belongs to Y; D is passed as 0
        ' because the L formulas do not use it, and an angle of exactly 0 takes the Else branch.
        If (PrincipalAngle(ShapeID, A, B, C, 0)) > 0 Then
            kY = kZ_J_filler 'different to notation used in Reddy...
            kZ = kY_J_filler
        Else
            kY = kY_J_filler
            kZ = kZ_J_filler
        End If

    End Sub
End Module
