' Computes the cross-section properties of a beam: area, second moments, product of inertia,
' principal angle, torsion constant, shear factors, shear centre and perimeter. It also produces
' the outline and stress-point coordinates used for drawing and for stress recovery. A section is
' built either from a MaterialProperties record or from a shape plus four dimensions, and it never
' changes afterwards. Geometry is first laid out in a corner frame whose origin is a corner of the
' bounding box. CentroidCorner finds the centroid in that frame, and CornerToElementCentroidal
' shifts points to the centroid and rotates them by AngleOrthogonalToElement. Iyy, Izz and Iyz are
' turned through that same angle into IVV, IWW and IVW, which NormalStress combines with points
' from PointCoords.
Option Strict On

''' <summary>
''' Nothing is cached: every public property recomputes from the stored dimensions on each call, so
''' methods such as NormalStress run CentroidCorner and Area several times.
''' </summary>
Friend Class BeamSection

    ''' <summary>
    ''' Shape tag that drives every Select Case below. None marks a material type the first
    ''' constructor does not recognise. GENERAL means the section properties are supplied directly
    ''' instead of being derived from dimensions. L and LAxisAligned share every formula and differ
    ''' only in AngleOrthogonalToElement.
    ''' </summary>
    Public Enum BeamShape
        None = 0
        C = 1
        T = 2
        L = 3
        LAxisAligned = 4
        I = 5
        BOX = 6
        RECT = 7
        TUBE = 8
        ROUND_BAR = 9
        GENERAL = 10
    End Enum

    ''' <summary>
    ''' The meaning of the four dimensions depends on the shape: DimA and DimB are the two side
    ''' lengths for RECT, and the outer and inner radii for TUBE. Dimensions a shape does not use
    ''' are set to 0.
    ''' </summary>
    Private ReadOnly ShapeId As BeamShape
    Private ReadOnly DimA As Double
    Private ReadOnly DimB As Double
    Private ReadOnly DimC As Double
    Private ReadOnly DimD As Double

    'only for ShapeId=GENERAL
    Private ReadOnly GeneralArea As Double
    Private ReadOnly GeneralIVV As Double
    Private ReadOnly GeneralIWW As Double
    Private ReadOnly GeneralTorsionConstant As Double
    Private ReadOnly GeneralPerimeter As Double
    ''' <summary>
    ''' These keep their default 0 unless the material's ShearFlexibility property is nonzero; see
    ''' the constructor.
    ''' </summary>
    Private ReadOnly GeneralShearFactorV As Double
    Private ReadOnly GeneralShearFactorW As Double
    Private ReadOnly GeneralShearCenterV As Double
    Private ReadOnly GeneralShearCenterW As Double

    ''' <summary>
    ''' Maps the material's geometric type to a shape and copies the matching dimension properties.
    ''' Any type not listed gives None, which IsValid reports as False and for which the property
    ''' methods return 0.
    ''' </summary>
    Public Sub New(material As MaterialProperties)
        Select Case material.GeometricType
            Case MaterialTypeType.CSection
                ShapeId = BeamShape.C
                DimA = material.Prop(MaterialProp.Ca)
                DimB = material.Prop(MaterialProp.Cb)
                DimC = material.Prop(MaterialProp.Cc)
                DimD = material.Prop(MaterialProp.Cd)
            Case MaterialTypeType.TSection
                ShapeId = BeamShape.T
                DimA = material.Prop(MaterialProp.Ta)
                DimB = material.Prop(MaterialProp.Tb)
                DimC = material.Prop(MaterialProp.Tc)
                DimD = material.Prop(MaterialProp.Td)
            Case MaterialTypeType.LSection
                ShapeId = BeamShape.L
                DimA = material.Prop(MaterialProp.La)
                DimB = material.Prop(MaterialProp.Lb)
                DimC = material.Prop(MaterialProp.Lc)
                ' An L section has only three dimensions, so DimD stays 0.
                DimD = 0
            Case MaterialTypeType.LSectionAxisAligned
                ShapeId = BeamShape.LAxisAligned
                DimA = material.Prop(MaterialProp.La)
                DimB = material.Prop(MaterialProp.Lb)
                DimC = material.Prop(MaterialProp.Lc)
                DimD = 0
            Case MaterialTypeType.ISection
                ShapeId = BeamShape.I
                DimA = material.Prop(MaterialProp.Ia)
                DimB = material.Prop(MaterialProp.Ib)
                DimC = material.Prop(MaterialProp.Ic)
                DimD = material.Prop(MaterialProp.Id)
            Case MaterialTypeType.RectangularBar
                ShapeId = BeamShape.RECT
                DimA = material.Prop(MaterialProp.Recta)
                DimB = material.Prop(MaterialProp.Rectb)
                DimC = 0
                DimD = 0
            Case MaterialTypeType.RectangularTube
                ShapeId = BeamShape.BOX
                DimA = material.Prop(MaterialProp.Recta)
                DimB = material.Prop(MaterialProp.Rectb)
                DimC = material.Prop(MaterialProp.RectThickness)
                DimD = 0
            Case MaterialTypeType.CircularBar
                ShapeId = BeamShape.ROUND_BAR
                ' The material stores diameters. Halving them makes DimA the outer radius (and
                ' DimB the inner radius for tubes), which every circular formula below assumes.
                DimA = material.Prop(MaterialProp.RoundOD) / 2
                DimB = 0
                DimC = 0
                DimD = 0
            Case MaterialTypeType.CircularTube
                ShapeId = BeamShape.TUBE
                DimA = material.Prop(MaterialProp.RoundOD) / 2
                DimB = material.Prop(MaterialProp.RoundID) / 2
                DimC = 0
                DimD = 0
            Case MaterialTypeType.UniformGeneralSection
                ShapeId = BeamShape.GENERAL
                DimA = 0
                DimB = 0
                DimC = 0
                DimD = 0
                ' Properties are taken as stored. DimA to DimD stay 0, and the methods return
                ' these stored values instead of computing them.
                GeneralArea = material.Prop(MaterialProp.Area)
                GeneralIVV = material.Prop(MaterialProp.Iyy)
                GeneralIWW = material.Prop(MaterialProp.Izz)
                GeneralTorsionConstant = material.Prop(MaterialProp.TorsionConstant)
                GeneralPerimeter = material.Prop(MaterialProp.Perimeter)
                GeneralShearCenterV = material.Prop(MaterialProp.ShearCenterV)
                GeneralShearCenterW = material.Prop(MaterialProp.LastGeometric)
                ' Shear factors are read only when ShearFlexibility is nonzero; otherwise both
                ' fields stay 0 and ShearFactor1 and ShearFactor2 return 0 for this section.
                If material.Prop(MaterialProp.ShearFlexibility) <> 0 Then
                    GeneralShearFactorV = material.Prop(MaterialProp.ShearFactorV)
                    GeneralShearFactorW = material.Prop(MaterialProp.ShearFactorW)
                End If
            Case Else
                ShapeId = BeamShape.None
                DimA = 0
                DimB = 0
                DimC = 0
                DimD = 0
        End Select
    End Sub

    ''' <summary>
    ''' Builds a section directly from a shape and four dimensions; PrincipalSection uses this to
    ''' turn an axis-aligned L into a principal-axis L. GENERAL and None are rejected with an
    ''' exception, since this overload has no parameters for the stored general properties.
    ''' </summary>
    Public Sub New(newShapeId As BeamShape, newDimA As Double, newDimB As Double, newDimC As Double, newDimD As Double)
        If newShapeId = BeamShape.GENERAL Or newShapeId = BeamShape.None Then
            Throw New System.Exception("E296198")
        End If
        Me.ShapeId = newShapeId
        Me.DimA = newDimA
        Me.DimB = newDimB
        Me.DimC = newDimC
        Me.DimD = newDimD
    End Sub

    ''' <summary>
    ''' False only for sections built from an unrecognised material type; GENERAL counts as valid.
    ''' </summary>
    Public ReadOnly Property IsValid As Boolean
        Get
            Return ShapeId <> BeamShape.None
        End Get
    End Property

    ''' <summary>
    ''' Sums rectangles or circles from the dimensions. Example for a C with DimA=10, DimB=20,
    ''' DimC=1, DimD=2: the two legs give 2·10·1 = 20, and the web between them gives (20−2)·2 = 36,
    ''' for 56 in total. Dimensions are not checked here, so inconsistent input can give zero or a
    ''' negative area.
    ''' </summary>
    Public Function Area() As Double
        Dim area_calculated As Double
        Select Case ShapeId
            Case BeamShape.C
                area_calculated = 2 * DimA * DimC + (DimB - 2 * DimC) * DimD
            Case BeamShape.T
                area_calculated = DimA * DimC + DimB * DimD
            Case BeamShape.L, BeamShape.LAxisAligned
                area_calculated = DimA * DimC + (DimB - DimC) * DimC
            Case BeamShape.I
                area_calculated = (DimA - 2 * DimC) * DimD + 2 * DimB * DimC
            Case BeamShape.BOX
                area_calculated = 2 * DimA * DimC + 2 * (DimB - 2 * DimC) * DimC
            Case BeamShape.RECT
                area_calculated = DimA * DimB
            Case BeamShape.TUBE
                ' π(ro²−ri²) using radii; for example, ro=2 and ri=1 give 3π ≈ 9.42.
                area_calculated = Math.PI * Math.Pow(DimA, 2) - Math.PI * Math.Pow(DimB, 2)
            Case BeamShape.ROUND_BAR
                area_calculated = Math.PI * Math.Pow(DimA, 2)
            Case BeamShape.GENERAL
                area_calculated = GeneralArea
            Case BeamShape.None
                area_calculated = 0
        End Select
        Return area_calculated
    End Function

    ''' <summary>
    ''' Second moment about the element's v axis, obtained by rotating Iyy, Izz and Iyz through θ
    ''' from AngleOrthogonalToElement with the Mohr's-circle relation. θ is 0 for every shape except
    ''' L, so for all other shapes the result equals Iyy.
    ''' </summary>
    Public Function IVV() As Double
        Dim iyy_calculated As Double = Iyy()
        Dim izz_calculated As Double = Izz()
        Dim theta As Double = AngleOrthogonalToElement()
        Return (iyy_calculated + izz_calculated) / 2 + (iyy_calculated - izz_calculated) / 2 * Math.Cos(2 * theta) - Iyz() * Math.Sin(2 * theta)
    End Function

    ''' <summary>
    ''' Same rotation as IVV with the signs of the cosine and Iyz terms reversed, so IVV + IWW
    ''' always equals Iyy + Izz.
    ''' </summary>
    Public Function IWW() As Double
        Dim iyy_calculated As Double = Iyy()
        Dim izz_calculated As Double = Izz()
        Dim theta As Double = AngleOrthogonalToElement()
        Return (iyy_calculated + izz_calculated) / 2 - (iyy_calculated - izz_calculated) / 2 * Math.Cos(2 * theta) + Iyz() * Math.Sin(2 * theta)
    End Function

    ''' <summary>
    ''' Product of inertia in element axes. For L, θ is the principal angle with tan 2θ =
    ''' −2Iyz/(Iyy−Izz), so the two terms cancel to zero up to rounding. For LAxisAligned, θ is 0
    ''' and Iyz is returned unchanged.
    ''' </summary>
    Public Function IVW() As Double
        Dim iyy_calculated As Double = Iyy()
        Dim izz_calculated As Double = Izz()
        Dim theta As Double = AngleOrthogonalToElement()
        Return (iyy_calculated - izz_calculated) / 2 * Math.Sin(2 * theta) + Iyz() * Math.Cos(2 * theta)
    End Function

    ''' <summary>
    ''' Second moment from spread along z: each rectangle's z extent is cubed against its y width.
    ''' It is built with the parallel-axis theorem as each piece's own b·h³/12 plus its area times
    ''' the squared distance of its centre from centZ. CentroidCorner runs first so that those
    ''' distances are measured from the centroid.
    ''' </summary>
    Private Function Iyy() As Double
        Dim iyy_calculated As Double
        Dim centY As Double
        Dim centZ As Double
        CentroidCorner(centY, centZ)
        Select Case ShapeId
            Case BeamShape.C
                iyy_calculated = 2 * (DimC * Math.Pow(DimA, 3) / 12 + DimA * DimC * Math.Pow(DimA / 2 - centZ, 2)) + (DimB - 2 * DimC) * Math.Pow(DimD, 3) / 12 + (DimB - 2 * DimC) * DimD * Math.Pow(DimD / 2 - (DimA - centZ), 2)
            Case BeamShape.T
                ' The T is symmetric about z = DimA/2: both the web (width DimB) and the flange
                ' (width DimA) are centred there, so no parallel-axis terms are needed.
                iyy_calculated = DimD * Math.Pow(DimB, 3) / 12 + DimC * Math.Pow(DimA, 3) / 12
            Case BeamShape.L, BeamShape.LAxisAligned
                iyy_calculated = DimC * Math.Pow(DimA, 3) / 12 + DimA * DimC * Math.Pow(DimA / 2 - centZ, 2) + (DimB - DimC) * Math.Pow(DimC, 3) / 12 + DimC * (DimB - DimC) * Math.Pow(DimC / 2 - (DimA - centZ), 2)
            Case BeamShape.I
                ' Both flanges (DimC thick in y, DimB wide in z) and the web are centred on z =
                ' DimB/2. The flanges therefore contribute 2·DimC·DimB³/12 and the web only its
                ' own term.
                iyy_calculated = DimC * Math.Pow(DimB, 3) / 6 + (DimA - 2 * DimC) * Math.Pow(DimD, 3) / 12
            Case BeamShape.BOX
                ' Outer rectangle minus the hollow, both centred, so no offsets are needed.
                ' Example with DimA=4, DimB=6, DimC=1: 4·216/12 − 2·64/12 = 72 − 10.67 = 61.33.
                iyy_calculated = DimA * Math.Pow(DimB, 3) / 12 - (DimA - 2 * DimC) * Math.Pow(DimB - 2 * DimC, 3) / 12
            Case BeamShape.RECT
                iyy_calculated = DimA * Math.Pow(DimB, 3) / 12
            Case BeamShape.TUBE
                ' Circular shapes have equal Iyy and Izz, each πr⁴/4.
                iyy_calculated = Math.PI / 4 * (Math.Pow(DimA, 4) - Math.Pow(DimB, 4))
            Case BeamShape.ROUND_BAR
                iyy_calculated = Math.PI / 4 * Math.Pow(DimA, 4)
            Case BeamShape.GENERAL
                iyy_calculated = GeneralIVV
            Case BeamShape.None
                iyy_calculated = 0
        End Select
        Return iyy_calculated
    End Function

    ''' <summary>
    ''' Counterpart of Iyy for spread along y, measured about centY with the same parallel-axis
    ''' construction.
    ''' </summary>
    Private Function Izz() As Double
        Dim izz_calculated As Double
        Dim centY As Double
        Dim centZ As Double
        CentroidCorner(centY, centZ)
        Select Case ShapeId
            Case BeamShape.C
                ' The C is symmetric about y = DimB/2. Each leg's centre sits DimB/2 − DimC/2 from
                ' that line, and the web is centred on it.
                izz_calculated = 2 * (DimA * Math.Pow(DimC, 3) / 12 + DimA * DimC * Math.Pow(DimB / 2 - DimC / 2, 2)) + DimD * Math.Pow(DimB - 2 * DimC, 3) / 12
            Case BeamShape.T
                ' The web spans y from 0 to DimD and the flange spans y from DimD to DimD+DimC.
                ' Their centres at DimD/2 and DimD+DimC/2 are offset from centY.
                izz_calculated = DimB * Math.Pow(DimD, 3) / 12 + DimB * DimD * Math.Pow(DimD / 2 - centY, 2) + DimA * Math.Pow(DimC, 3) / 12 + DimA * DimC * Math.Pow(DimC / 2 + DimD - centY, 2)
            Case BeamShape.L, BeamShape.LAxisAligned
                izz_calculated = (DimA - DimC) * Math.Pow(DimC, 3) / 12 + (DimA - DimC) * DimC * Math.Pow(DimC / 2 - centY, 2) + DimC * Math.Pow(DimB, 3) / 12 + DimC * DimB * Math.Pow(DimB / 2 - centY, 2)
            Case BeamShape.I
                izz_calculated = DimD * Math.Pow(DimA - 2 * DimC, 3) / 12 + 2 * (DimB * Math.Pow(DimC, 3) / 12 + DimB * DimC * Math.Pow(DimA / 2 - DimC / 2, 2))
            Case BeamShape.BOX
                izz_calculated = DimB * Math.Pow(DimA, 3) / 12 - (DimB - 2 * DimC) * Math.Pow(DimA - 2 * DimC, 3) / 12
            Case BeamShape.RECT
                izz_calculated = DimB * Math.Pow(DimA, 3) / 12
            Case BeamShape.TUBE
                izz_calculated = Math.PI / 4 * (Math.Pow(DimA, 4) - Math.Pow(DimB, 4))
            Case BeamShape.ROUND_BAR
                izz_calculated = Math.PI / 4 * Math.Pow(DimA, 4)
            Case BeamShape.GENERAL
                izz_calculated = GeneralIWW
            Case BeamShape.None
                izz_calculated = 0
        End Select
        Return izz_calculated
    End Function

    ''' <summary>
    ''' Product of inertia about the centroid in corner axes. Every shape other than L is symmetric
    ''' about a centroidal axis here, so only the L case is nonzero; GENERAL has no stored product
    ''' and gives 0.
    ''' </summary>
    Private Function Iyz() As Double
        Dim iyz_calculated As Double
        Dim centY As Double
        Dim centZ As Double
        CentroidCorner(centY, centZ)
        Select Case ShapeId
            Case BeamShape.C
                iyz_calculated = 0
            Case BeamShape.T
                iyz_calculated = 0
            Case BeamShape.L, BeamShape.LAxisAligned
                ' Sums area × y offset × z offset over the two legs. The vertical leg (DimA by
                ' DimC) is centred at (DimC/2, DimA/2). The horizontal leg ((DimB−DimC) by DimC)
                ' is centred at ((DimB+DimC)/2, DimA−DimC/2).
                iyz_calculated = (DimC / 2 - centY) * (DimA / 2 - centZ) * DimA * DimC + (DimB / 2 + DimC / 2 - centY) * (DimA - DimC / 2 - centZ) * (DimB - DimC) * DimC
            Case BeamShape.I
                iyz_calculated = 0
            Case BeamShape.BOX
                iyz_calculated = 0
            Case BeamShape.RECT
                iyz_calculated = 0
            Case BeamShape.TUBE
                iyz_calculated = 0
            Case BeamShape.ROUND_BAR
                iyz_calculated = 0
            Case BeamShape.GENERAL
                iyz_calculated = 0
            Case BeamShape.None
                iyz_calculated = 0
        End Select
        Return iyz_calculated
    End Function

    ''' <summary>
    ''' Returns the centroid position in the corner frame, whose origin is the (0,0) corner used by
    ''' Coords and GraphicsCorners. Symmetric shapes take the midpoint directly, while C, T and L
    ''' divide a first moment of area by Area(). Circles are centred at (DimA, DimA) because their
    ''' outline lies in the box from 0 to 2·DimA.
    ''' </summary>
    Private Sub CentroidCorner(ByRef centY As Double, ByRef centZ As Double)
        Select Case ShapeId
            Case BeamShape.C
                centY = DimB / 2
                ' The numerator is the first moment, about the web face at z = DimA, of the legs
                ' (A²·C for both) and the web (D²/2·(B−2C)). Example with DimA=10, DimB=20,
                ' DimC=1, DimD=2: (100 + 36)/56 ≈ 2.43, so centZ ≈ 7.57.
                centZ = DimA - (Math.Pow(DimA, 2) * DimC + Math.Pow(DimD, 2) / 2 * (DimB - 2 * DimC)) / Area()
            Case BeamShape.T
                centY = ((DimC / 2 + DimD) * DimA * DimC + DimD / 2 * DimB * DimD) / Area()
                centZ = DimA / 2
            Case BeamShape.L, BeamShape.LAxisAligned
                centY = (Math.Pow(DimC, 2) / 2 * DimA + (DimB + DimC) / 2 * (DimB - DimC) * DimC) / Area()
                centZ = (Math.Pow(DimA, 2) / 2 * DimC + DimC * (DimA - DimC / 2) * (DimB - DimC)) / Area()
            Case BeamShape.I
                centY = DimA / 2
                centZ = DimB / 2
            Case BeamShape.BOX
                centY = DimA / 2
                centZ = DimB / 2
            Case BeamShape.RECT
                centY = DimA / 2
                centZ = DimB / 2
            Case BeamShape.TUBE
                centY = DimA
                centZ = DimA
            Case BeamShape.ROUND_BAR
                centY = DimA
                centZ = DimA
            Case BeamShape.GENERAL
                centY = 0
                centZ = 0
            Case BeamShape.None
                centY = 0
                centZ = 0
        End Select
        ' A zero Area makes the C, T and L divisions produce NaN or infinity. Any value flagged by
        ' CommonUtilities.IsNaNOrInfinity is replaced by 0, so the shift in
        ' CornerToElementCentroidal stays a plain number.
        If CommonUtilities.IsNaNOrInfinity(centY) Then centY = 0
        If CommonUtilities.IsNaNOrInfinity(centZ) Then centZ = 0
    End Sub

    ''' <summary>
    ''' Returns the shear centre in element-centroidal axes. C, T and L locate it in the corner
    ''' frame and pass it through CornerToElementCentroidal. GENERAL returns its stored values as
    ''' they are, and every other shape returns (0, 0), the centroid.
    ''' </summary>
    Public Sub ShearCenter(ByRef v As Double, ByRef w As Double)
        Dim target_y As Double
        Dim target_z As Double

        Select Case ShapeId
            Case BeamShape.C
                ' eSq runs from the leg tips at z = 0 to the web mid-line, and gSq is the spacing
                ' between the two leg mid-lines. delta places the shear centre that far past the
                ' web mid-line, on the side away from the legs.
                Dim eSq As Double = DimA - DimD / 2
                Dim gSq As Double = DimB - DimC
                Dim delta As Double = 3 * Math.Pow(eSq, 2) * DimC / (6 * eSq * DimC + gSq * DimD)
                ' A zero denominator (zero thicknesses) would give NaN or infinity. delta then
                ' falls back to 0, which puts the shear centre on the web mid-line.
                If CommonUtilities.IsNaNOrInfinity(delta) Then delta = 0
                target_y = DimB / 2
                target_z = DimA - DimD / 2 + delta
            Case BeamShape.T
                ' Shear centre on the flange mid-line, y = DimD + DimC/2, on the symmetry axis.
                target_y = DimD + DimC / 2
                target_z = DimA / 2
            Case BeamShape.L, BeamShape.LAxisAligned
                ' Shear centre where the two leg mid-lines cross, at (DimC/2, DimA − DimC/2) in
                ' the corner frame.
                target_y = DimC / 2
                target_z = DimA - DimC / 2
            Case BeamShape.GENERAL
                v = GeneralShearCenterV
                w = GeneralShearCenterW
                Exit Sub
            Case Else
                v = 0
                w = 0
                Exit Sub
        End Select
        CornerToElementCentroidal(target_y, target_z)
        v = target_y
        w = target_z
    End Sub

    ''' <summary>
    ''' Approximates the St Venant torsion constant. Open shapes are split into rectangles, each
    ''' given b·t³·(1/3 − 0.21·t/b·(1 − t⁴/(12·b⁴))) or a similar short-piece form, plus a junction
    ''' term chi·lambda⁴. BOX uses a closed thin-walled formula and circles use the polar moment. If
    ''' ValidateDimensions returns any message, 0 is returned before a formula runs.
    ''' </summary>
    Public Function TorsionConstant() As Double
        If ValidateDimensions() <> "" Then
            Return 0.0#
        End If
        Dim lambda As Double
        Dim GJ2 As Double
        Dim lambda2 As Double
        Dim a_calc As Double
        Dim b_calc As Double
        Dim chi As Double
        Select Case ShapeId
            Case BeamShape.C
                Dim a As Double
                Dim b As Double
                Dim L_c As Double
                Dim d_c As Double
                ' Chooses which part is the main rectangle. If the legs (thickness DimC) are
                ' thicker, a full leg of length DimA is the main piece and half the web is
                ' attached. Otherwise half the web is the main piece and a leg, shortened by the
                ' web thickness, is attached. The return value doubles this half of the symmetric
                ' channel.
                If DimC > DimD Then
                    a = DimA
                    b = DimC
                    L_c = DimB / 2 - DimC
                    d_c = DimD
                Else
                    a = DimB / 2
                    b = DimD
                    L_c = DimA - DimD
                    d_c = DimC
                End If
                ' The / operator in Visual Basic always divides in floating point, so 1 / 3
                ' evaluates to 0.333… here, not 0.
                GJ2 = 1 - Math.Pow(b, 4) / (12 * Math.Pow(a, 4))
                GJ2 = 1 / 3 - 0.21 * b / a * GJ2
                GJ2 = a * Math.Pow(b, 3) * GJ2
                lambda2 = 1 - Math.Pow(d_c, 4) / (192 * Math.Pow(L_c, 4))
                lambda2 = 1 / 3 - 0.105 * d_c / L_c * lambda2
                lambda2 = L_c * Math.Pow(d_c, 3) * lambda2
                chi = d_c / b * 0.07
                lambda = 2 * (d_c + b - Math.Sqrt(2 * b * d_c))
                Return 2 * (GJ2 + lambda2 + chi * Math.Pow(lambda, 4))
            Case BeamShape.T
                GJ2 = 1 - Math.Pow(DimC, 4) / (12 * Math.Pow(DimA, 4))
                GJ2 = 1 / 3 - 0.21 * DimC / DimA * GJ2
                GJ2 = DimA * Math.Pow(DimC, 3) * GJ2
                lambda2 = 1 - Math.Pow(DimB, 4) / (192 * Math.Pow(DimD, 4))
                lambda2 = 1 / 3 - 0.105 * DimB / DimD * lambda2
                lambda2 = DimD * Math.Pow(DimB, 3) * lambda2
                ' chi scales with the ratio of the thinner to the thicker of flange thickness DimC
                ' and web thickness DimB, so it is at most 0.15.
                If DimC < DimB Then
                    a_calc = DimC
                    b_calc = DimB
                Else
                    a_calc = DimB
                    b_calc = DimC
                End If
                chi = a_calc / b_calc * 0.15
                ' lambda sizes the junction. For a web narrower than twice the flange thickness it
                ' is DimC + DimB²/(4·DimC); otherwise it is DimB. Example with DimC=2, DimB=3:
                ' since 3 < 4, lambda = 2 + 9/8 = 3.125.
                If DimB < 2 * DimC Then
                    lambda = DimC + Math.Pow(DimB, 2) / (4 * DimC)
                Else
                    lambda = DimB
                End If
                Return GJ2 + lambda2 + chi * Math.Pow(lambda, 4)
            Case BeamShape.L, BeamShape.LAxisAligned
                GJ2 = 1 - Math.Pow(DimC, 4) / (12 * Math.Pow(DimA, 4))
                GJ2 = 1 / 3 - 0.21 * DimC / DimA * GJ2
                GJ2 = DimA * Math.Pow(DimC, 3) * GJ2
                lambda2 = 1 - Math.Pow(DimC, 4) / (192 * Math.Pow(DimB - DimC, 4))
                lambda2 = 1 / 3 - 0.105 * DimC / (DimB - DimC) * lambda2
                lambda2 = (DimB - DimC) * Math.Pow(DimC, 3) * lambda2
                chi = 0.07
                ' Fixed junction term for the corner where the equal-thickness legs meet: chi =
                ' 0.07 and lambda = (4 − 2√2)·DimC ≈ 1.17·DimC.
                lambda = (4 - 2 * Math.Sqrt(2)) * DimC
                Return GJ2 + lambda2 + chi * Math.Pow(lambda, 4)
            Case BeamShape.I
                GJ2 = 1 - Math.Pow(DimC, 4) / (12 * Math.Pow(DimB, 4))
                GJ2 = 1 / 3 - 0.21 * DimC / DimB * GJ2
                GJ2 = DimB * Math.Pow(DimC, 3) * GJ2
                ' The web between the flanges, (DimA − 2·DimC) long and DimD thick, uses the plain
                ' b·t³/3 form. The return adds two flanges and two junctions.
                lambda2 = 1 / 3 * (DimA - 2 * DimC) * Math.Pow(DimD, 3)
                If DimC < DimD Then
                    a_calc = DimC
                    b_calc = DimD
                Else
                    a_calc = DimD
                    b_calc = DimC
                End If
                chi = a_calc / b_calc * 0.15
                If DimD < 2 * DimC Then
                    lambda = DimC + Math.Pow(DimD, 2) / (4 * DimC)
                Else
                    lambda = DimD
                End If
                Return 2 * GJ2 + lambda2 + 2 * chi * Math.Pow(lambda, 4)
            Case BeamShape.BOX
                chi = DimA * DimC + DimB * DimC - 2 * Math.Pow(DimC, 2)
                ' Closed-section form 2·t²·(a−t)²·(b−t)²/(a·t + b·t − 2t²), built on the wall
                ' mid-line rectangle a−t by b−t. Example with DimA=4, DimB=6, t=1: 2·9·25/(4+6−2)
                ' = 450/8 = 56.25.
                Return 2 * Math.Pow(DimC, 2) * Math.Pow(DimA - DimC, 2) * Math.Pow(DimB - DimC, 2) / chi
            Case BeamShape.RECT
                Dim b As Double
                Dim a As Double
                ' Orders the sides so b is the longer and a the shorter, which keeps the ratio a/b
                ' at most 1. Example for 4 by 2: b=4, a=2, J = 4·8·(1/3 − 0.105·(1 − 16/3072)) ≈
                ' 7.32.
                If DimA > DimB Then
                    b = DimA
                    a = DimB
                Else
                    b = DimB
                    a = DimA
                End If
                GJ2 = Math.Pow(a, 4) / (12 * Math.Pow(b, 4))
                GJ2 = 1 - GJ2
                GJ2 = 1 / 3 - 0.21 * a / b * GJ2
                Return b * Math.Pow(a, 3) * GJ2
            Case BeamShape.TUBE
                ' Polar moment π/2·(ro⁴ − ri⁴) using radii.
                Return 1 / 2 * Math.PI * (Math.Pow(DimA, 4) - Math.Pow(DimB, 4))
            Case BeamShape.ROUND_BAR
                Return 1 / 2 * Math.PI * Math.Pow(DimA, 4)
            Case BeamShape.GENERAL
                Return GeneralTorsionConstant
            Case BeamShape.None
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Returns an empty string for acceptable dimensions and a message otherwise. The checks run in
    ''' order and each failing one overwrites the message, so only the last failure is reported. For
    ''' example, a C with both DimB &lt; 2·DimC and DimA &lt; DimD reports the DimA message. GENERAL
    ''' and None always pass.
    ''' </summary>
    Private Function ValidateDimensions() As String
        Dim validation_error_message As String = ""
        Select Case ShapeId
            Case BeamShape.C
                If DimA <= 0 Or DimB <= 0 Or DimC <= 0 Or DimD <= 0 Then
                    validation_error_message = "Dimensions must be greater than zero"
                End If
                If DimB < 2 * DimC Then
                    validation_error_message = "Dimension b cannot be less than 2c"
                End If
                If DimA < DimD Then
                    validation_error_message = "Dimension a cannot be less than d"
                End If
                ' The C leg thickness DimC and web thickness DimD must be within a factor of two
                ' of each other: DimC=1 with DimD=2 passes, but DimD=2.5 fails.
                If DimD > 2 * DimC Or DimC > 2 * DimD Then
                    validation_error_message = "Dimensions c and d cannot differ by more than a factor of 2"
                End If
            Case BeamShape.T
                If DimA <= 0 Or DimB <= 0 Or DimC <= 0 Or DimD <= 0 Then
                    validation_error_message = "Dimensions must be greater than zero"
                End If
                If DimA < DimB Then
                    validation_error_message = "Dimension a cannot be less than b"
                End If
                If DimA < DimC Then
                    validation_error_message = "Dimension a cannot be less than c"
                End If
                If DimD < DimB Then
                    validation_error_message = "Dimension d cannot be less than b"
                End If
            Case BeamShape.L, BeamShape.LAxisAligned
                If DimA <= 0 Or DimB <= 0 Or DimC <= 0 Then
                    validation_error_message = "Dimensions must be greater than zero"
                End If
                If DimA < DimC Then
                    validation_error_message = "Dimension a cannot be less than c"
                End If
                If DimB < 2 * DimC Then
                    validation_error_message = "Dimension b cannot be less than 2c"
                End If
            Case BeamShape.I
                If DimA <= 0 Or DimB <= 0 Or DimC <= 0 Or DimD <= 0 Then
                    validation_error_message = "Dimensions must be greater than zero"
                End If
                If DimB < DimD Then
                    validation_error_message = "Dimension b cannot be less than d"
                End If
                If DimB < DimC Then
                    validation_error_message = "Dimension b cannot be less than c"
                End If
                If DimA < 2 * DimC + DimD Then
                    validation_error_message = "Dimension a cannot be less than 2c+d"
                End If
            Case BeamShape.BOX
                If DimA <= 0 Or DimB <= 0 Or DimC <= 0 Then
                    validation_error_message = "Dimensions must be greater than zero"
                End If
                If DimA < 2 * DimC Then
                    validation_error_message = "Dimension a cannot be less than 2c"
                End If
                If DimB < 2 * DimC Then
                    validation_error_message = "Dimension b cannot be less than 2c"
                End If
            Case BeamShape.RECT
                If DimA <= 0 Or DimB <= 0 Then
                    validation_error_message = "Dimensions must be greater than zero"
                End If
            Case BeamShape.TUBE
                If DimA <= 0 Then
                    validation_error_message = "Dimensions must be greater than zero"
                End If
                ' Only the outer radius has to be positive; an inner radius of 0 passes.
                If DimA < DimB Then
                    validation_error_message = "Dimension a cannot be less than b"
                End If
            Case BeamShape.ROUND_BAR
                If DimA <= 0 Then
                    validation_error_message = "Dimensions must be greater than zero"
                End If
            Case BeamShape.GENERAL
                validation_error_message = ""
            Case BeamShape.None
                validation_error_message = ""
        End Select
        Return validation_error_message
    End Function

    ''' <summary>
    ''' Length of the outline, counting both inner and outer boundaries for BOX and TUBE. The C
    ''' expression reduces to 4·DimA + 2·DimB − 2·DimD, the sum of the eight edges drawn in
    ''' GraphicsCorners; for example, DimA=10, DimB=20, DimD=2 give 76.
    ''' </summary>
    Public Function Perimeter() As Double
        Dim Perimeter_calculated As Double
        Select Case ShapeId
            Case BeamShape.C
                Perimeter_calculated = 2 * DimA + DimB + 2 * DimC + DimB - 2 * DimC + 2 * (DimA - DimD)
            Case BeamShape.T
                Perimeter_calculated = 2 * DimA + 2 * DimC + 2 * DimD
            Case BeamShape.L, BeamShape.LAxisAligned
                Perimeter_calculated = 2 * DimA + 2 * DimB
            Case BeamShape.I
                Perimeter_calculated = 2 * DimB + 2 * DimA + 2 * (DimB - DimD)
            Case BeamShape.RECT
                Perimeter_calculated = 2 * DimA + 2 * DimB
            Case BeamShape.BOX
                Perimeter_calculated = 2 * DimA + 2 * DimB + 2 * (DimA - 2 * DimC) + 2 * (DimB - 2 * DimC)
            Case BeamShape.ROUND_BAR
                Perimeter_calculated = 2 * Math.PI * DimA
            Case BeamShape.TUBE
                Perimeter_calculated = 2 * Math.PI * DimA + 2 * Math.PI * DimB
            Case BeamShape.GENERAL
                Perimeter_calculated = GeneralPerimeter
            Case BeamShape.None
                Perimeter_calculated = 0
        End Select
        Return Perimeter_calculated
    End Function

    ''' <summary>
    ''' Shear correction factor for the v direction, the counterpart of GeneralShearFactorV.
    ''' Thin-walled shapes use a rational formula in Abar, a flange-to-web area ratio, and y_obar, a
    ''' depth ratio. RECT gives 5/6 and ROUND_BAR gives 6/7.
    ''' </summary>
    Public Function ShearFactor1() As Double
        Dim shear_calculated As Double
        Dim Abar As Double
        Dim hstar As Double
        Dim y_obar As Double
        Select Case ShapeId
            Case BeamShape.C
                ' Abar compares the area of both legs, measured to the web mid-line, with the area
                ' of the web between the leg mid-lines.
                Abar = 2 * (DimA - DimD / 2) * DimC / ((DimB - DimC) * DimD)
                y_obar = (DimA - DimD / 2) / (DimB - DimC)
                shear_calculated = 10 * Math.Pow(1 + 3 * Abar, 2) / (12 + 72 * Abar + 150 * Math.Pow(Abar, 2) + 90 * Math.Pow(Abar, 3) + 120 * Math.Pow(y_obar, 2) * (Abar + Math.Pow(Abar, 2)))
            Case BeamShape.T
                ' hstar runs from the bottom of the web to the flange mid-line, and Abar is flange
                ' area over web area based on that height.
                hstar = DimD + DimC / 2
                y_obar = DimA / hstar
                Abar = DimA * DimC / (hstar * DimB)
                shear_calculated = 10 * Math.Pow(1 + 4 * Abar, 2) / (12 + 96 * Abar + 276 * Math.Pow(Abar, 2) + 192 * Math.Pow(Abar, 3) + 30 * Math.Pow(y_obar, 2) * (Abar + Math.Pow(Abar, 2)))
            Case BeamShape.L, BeamShape.LAxisAligned
                ' The literal 0.0 passed to the ByRef kZ parameter becomes a temporary, so only kY
                ' is kept here.
                ShearFactorL(shear_calculated, 0.0)
            Case BeamShape.I
                hstar = DimA - DimC
                y_obar = DimB / hstar
                ' hstar is the distance between flange mid-lines, and Abar is the area of both
                ' flanges over the web area based on that height.
                Abar = 2 * DimB * DimC / (hstar * DimD)
                shear_calculated = 10 * Math.Pow(1 + 3 * Abar, 2) / (12 + 72 * Abar + 150 * Math.Pow(Abar, 2) + 90 * Math.Pow(Abar, 3) + 30 * Math.Pow(y_obar, 2) * (Abar + Math.Pow(Abar, 2)))
            Case BeamShape.BOX
                ' Abar and y_obar are the same ratio, (DimB−2·DimC)/DimA. ShearFactor2 applies the
                ' same formula with DimA and DimB swapped.
                y_obar = (DimB - 2 * DimC) / DimA
                Abar = y_obar
                shear_calculated = 10 * Math.Pow(1 + 3 * Abar, 2) / (12 + 72 * Abar + 150 * Math.Pow(Abar, 2) + 90 * Math.Pow(Abar, 3) + 10 * Math.Pow(y_obar, 2) * (3 * Abar + 3 * Math.Pow(Abar, 2)))
            Case BeamShape.RECT
                ' Floating division, so this is 0.8333 rather than 0.
                shear_calculated = 5 / 6
            Case BeamShape.TUBE
                ' With m = ri/ro the factor is 6(1+m²)²/(7(1+m²)²+20m²). m=0 gives 6/7, the
                ' ROUND_BAR value, and m=1 gives 24/48 = 0.5.
                y_obar = DimB / DimA
                shear_calculated = 6 * Math.Pow(1 + Math.Pow(y_obar, 2), 2) / (7 * Math.Pow(1 + Math.Pow(y_obar, 2), 2) + 20 * Math.Pow(y_obar, 2))
            Case BeamShape.ROUND_BAR
                shear_calculated = 6 / 7
            Case BeamShape.GENERAL
                shear_calculated = GeneralShearFactorV
            Case BeamShape.None
                shear_calculated = 0
        End Select
        Return shear_calculated
    End Function

    ''' <summary>
    ''' Shear correction factor for the w direction, the counterpart of GeneralShearFactorW. RECT,
    ''' TUBE and ROUND_BAR reuse ShearFactor1 because their two directions give the same factor.
    ''' </summary>
    Public Function ShearFactor2() As Double
        Dim shear_calculated As Double
        Dim Abar As Double
        Dim y_obar As Double
        Dim nugrave As Double
        Select Case ShapeId
            Case BeamShape.C
                Abar = 2 * (DimA - DimD / 2) * DimC / ((DimB - DimC) * DimD)
                y_obar = (DimA - DimD / 2) / (DimB - DimC)
                shear_calculated = 5 * Abar * Math.Pow(y_obar, 2) * Math.Pow(Abar + 4, 2) / (3 * (1 + Abar) * (2 * Math.Pow(y_obar, 2) * (Math.Pow(Abar, 2) + 7 * Abar + 16) + 5 * Abar))
            Case BeamShape.T
                ' 5/6 times the fraction of the area in the flange. Example: a flange of 10·1 and
                ' a web of 1·8 give 5/6·10/18 ≈ 0.463.
                nugrave = DimA * DimC
                shear_calculated = 5 / 6 * nugrave / Area()
            Case BeamShape.L, BeamShape.LAxisAligned
                ' kY goes into nugrave_calculated, which is not used, and kZ into nugrave, which
                ' becomes the result.
                Dim nugrave_calculated As Double = 0
                ShearFactorL(nugrave_calculated, nugrave)
                shear_calculated = nugrave
            Case BeamShape.I
                ' Same rule as the T, using the area of both flanges.
                nugrave = 2 * DimB * DimC
                shear_calculated = 5 / 6 * nugrave / Area()
            Case BeamShape.BOX
                y_obar = (DimA - 2 * DimC) / DimB
                Abar = y_obar
                shear_calculated = 10 * Math.Pow(1 + 3 * Abar, 2) / (12 + 72 * Abar + 150 * Math.Pow(Abar, 2) + 90 * Math.Pow(Abar, 3) + 10 * Math.Pow(y_obar, 2) * (3 * Abar + 3 * Math.Pow(Abar, 2)))
            Case BeamShape.RECT
                shear_calculated = ShearFactor1()
            Case BeamShape.TUBE
                shear_calculated = ShearFactor1()
            Case BeamShape.ROUND_BAR
                shear_calculated = ShearFactor1()
            Case BeamShape.GENERAL
                shear_calculated = GeneralShearFactorW
            Case BeamShape.None
                shear_calculated = 0
        End Select
        Return shear_calculated
    End Function

    ''' <summary>
    ''' Shear factors of an L in its two principal directions. B is the shorter leg divided by the
    ''' longer (at most 1), so which leg is DimA does not matter. kappa_plus and kappa_minus are the
    ''' larger and smaller of (A11 + A2 ± tau)/2, with C_plus and C_minus formed the same way around
    ''' dee. The sign of AngleOrthogonalToPrincipal decides which of kappa_u and kappa_v goes to kY.
    ''' </summary>
    Private Sub ShearFactorL(ByRef kY As Double, ByRef kZ As Double)
        Dim B As Double
        If DimA > DimB Then
            B = DimB / DimA
        Else
            B = DimA / DimB
        End If
        Dim A11 As Double = 1 + 4 * B
        Dim A2 As Double = Math.Pow(B, 3) * (B + 4)
        Dim BSquared As Double = Math.Pow(B, 2)
        Dim C11 As Double = 1 + 6 * B + 10 * Math.Pow(B, 2)
        Dim D As Double = Math.Pow(B, 4) * (Math.Pow(B, 2) + 6 * B + 10)
        Dim tau As Double = Math.Sqrt(Math.Pow(A11 - A2, 2) + 36 * Math.Pow(B, 4))
        Dim kappa_plus As Double = 1 / 2 * (A11 + A2 + tau)
        Dim kappa_minus As Double = 1 / 2 * (A11 + A2 - tau)
        Dim dee As Double = (1 / 2 * (C11 - D) * (A11 - A2) + 15 * Math.Pow(B, 4) * (1 + 4 * B + BSquared)) / tau
        Dim C_plus As Double = (C11 + D) / 2 + dee
        Dim C_minus As Double = (C11 + D) / 2 - dee
        Dim kappa_u As Double = 5 * kappa_minus ^ 2 / (6 * (1 + B) ^ 2 * C_minus)
        Dim kappa_v As Double = 5 * kappa_plus ^ 2 / (6 * (1 + B) ^ 2 * C_plus)
        If AngleOrthogonalToPrincipal() > 0 Then
            kY = kappa_v
            kZ = kappa_u
        Else
            kY = kappa_u
            kZ = kappa_v
        End If
    End Sub

    ''' <summary>
    ''' Principal angle of an axis-aligned L built from the material. Any other material type, and
    ''' Nothing, gives 0. A temporary section is built only to evaluate the angle.
    ''' </summary>
    Public Shared Function PrincipalAngleFromV(material As MaterialProperties) As Double
        If material Is Nothing Then Return 0.0#
        If material.GeometricType <> MaterialTypeType.LSectionAxisAligned Then Return 0.0#
        Return (New BeamSection(material)).AngleOrthogonalToPrincipal()
    End Function

    ''' <summary>
    ''' For an axis-aligned L, returns an equivalent L-shaped section whose AngleOrthogonalToElement
    ''' rotates it into principal axes. Any other material gives the ordinary section.
    ''' </summary>
    Public Shared Function PrincipalSection(material As MaterialProperties) As BeamSection
        If material.GeometricType = MaterialTypeType.LSectionAxisAligned Then
            Return New BeamSection(BeamShape.L, material.Prop(MaterialProp.La), material.Prop(MaterialProp.Lb), material.Prop(MaterialProp.Lc), 0)
        Else
            Return New BeamSection(material)
        End If
    End Function

    ''' <summary>
    ''' Rotation applied to element axes: the principal angle for L and 0 for every other shape.
    ''' That includes LAxisAligned, which therefore keeps its corner axes and a nonzero IVW.
    ''' </summary>
    Public Function AngleOrthogonalToElement() As Double
        If ShapeId = BeamShape.L Then Return AngleOrthogonalToPrincipal()
        Return 0
    End Function

    ''' <summary>
    ''' Angle from the corner axes to the principal axes, θ = ½·atan(−2Iyz/(Iyy−Izz)), which lies in
    ''' (−π/4, π/4). An equal-leg L returns π/4 at once, the same value given below whenever Iyy
    ''' equals Izz while Iyz is nonzero.
    ''' </summary>
    Public Function AngleOrthogonalToPrincipal() As Double
        If (ShapeId = BeamShape.L Or ShapeId = BeamShape.LAxisAligned) AndAlso DimA = DimB AndAlso DimC > 0 Then
            Return Math.PI / 4
        End If
        ' Iyy, Izz and Iyz each recompute the centroid, so this runs three CentroidCorner passes.
        Dim Iyy_calc As Double = Iyy()
        Dim Izz_calc As Double = Izz()
        Dim Iyz_calc As Double = Iyz()
        ' Tested before the Iyy = Izz case, so square and circular sections, where Iyz is 0,
        ' return 0 rather than π/4.
        If Iyz_calc = 0 Then Return 0
        If Iyy_calc - Izz_calc = 0 Then
            Return Math.PI / 4
        Else
            Return Math.Atan(-2 * Iyz_calc / (Iyy_calc - Izz_calc)) / 2
        End If
    End Function

    ''' <summary>
    ''' Gives stress point pointId (1 to 4) in element-centroidal axes. Coords places it in the
    ''' corner frame, and CornerToElementCentroidal shifts and rotates it. For other ids, and for
    ''' GENERAL and None, Coords leaves pV and pW as passed in before the transform.
    ''' </summary>
    Public Sub PointCoords(pointId As Integer, ByRef pV As Double, ByRef pW As Double)
        Coords(pointId, pV, pW)
        CornerToElementCentroidal(pV, pW)
    End Sub

    ''' <summary>
    ''' Normal stress at (pV, pW) from bending moments about v and w plus axial force. When IVW is
    ''' nonzero and IVV·IWW − IVW² is positive, the coupled formula for bending off the principal
    ''' axes is used. Otherwise each moment is divided by its own second moment. Any term whose
    ''' divisor is zero is skipped, so a None section returns 0.
    ''' </summary>
    Public Function NormalStress(pV As Double, pW As Double, bendingMomentV As Double, bendingMomentW As Double, axialForce As Double) As Double
        Dim ivv_calculated As Double = IVV()
        Dim iww_calculated As Double = IWW()
        Dim ivw_calculated As Double = Me.IVW()
        Dim area_calculated As Double = Me.Area()
        Dim normalStress_calculated As Double = 0.0#
        ' Determinant of the v–w inertia matrix; it is the denominator of the coupled formula, so
        ' that branch requires it to be positive.
        Dim principalInertiaProduct As Double = ivv_calculated * iww_calculated - ivw_calculated ^ 2
        If ivw_calculated <> 0 AndAlso principalInertiaProduct > 0 Then
            'beam not aligned with principal directions
            Dim disto_x As Double = (bendingMomentV * iww_calculated + bendingMomentW * ivw_calculated) / principalInertiaProduct
            Dim disto_z As Double = -(bendingMomentW * ivv_calculated + bendingMomentV * ivw_calculated) / principalInertiaProduct
            normalStress_calculated = normalStress_calculated + disto_x * pW
            normalStress_calculated = normalStress_calculated + disto_z * pV
        Else
            'beam aligned with principal directions
            If ivv_calculated <> 0 Then normalStress_calculated = normalStress_calculated + bendingMomentV * pW / ivv_calculated
            If iww_calculated <> 0 Then normalStress_calculated = normalStress_calculated - bendingMomentW * pV / iww_calculated
        End If
        If area_calculated <> 0 Then normalStress_calculated = normalStress_calculated + axialForce / area_calculated
        Return normalStress_calculated
    End Function

    ''' <summary>
    ''' Builds the cross-section outline for rendering in element-centroidal axes. The array has
    ''' numCorners + 1 entries, and the last vertex of each loop repeats its first to close it.
    ''' Hollow shapes append an inner loop after the outer one. For None, numCorners stays 0 and a
    ''' single zero vertex is returned.
    ''' </summary>
    Public Function GraphicsCorners() As SlimDX.Vector3()
        Dim numCorners As Integer
        Select Case ShapeId
            Case BeamShape.C
                numCorners = 8
            Case BeamShape.T
                numCorners = 8
            Case BeamShape.L, BeamShape.LAxisAligned
                numCorners = 6
            Case BeamShape.I
                numCorners = 12
            Case BeamShape.RECT
                numCorners = 4
            Case BeamShape.BOX
                numCorners = 9
            Case BeamShape.ROUND_BAR
                numCorners = 12
            Case BeamShape.TUBE
                numCorners = 25
            Case BeamShape.GENERAL
                numCorners = 4
        End Select
        ' Visual Basic array bounds are inclusive, so this holds numCorners + 1 vectors, all
        ' starting at zero.
        Dim vertex(numCorners) As SlimDX.Vector3
        Select Case ShapeId
            Case BeamShape.C
                ' Outline in the corner frame: the legs run along z from 0 to DimA at both y ends,
                ' and the web crosses the top between z = DimA − DimD and DimA.
                vertex(0).Y = 0
                vertex(0).Z = CSng(DimA)
                vertex(1).Y = 0
                vertex(1).Z = 0
                vertex(2).Y = CSng(DimC)
                vertex(2).Z = 0
                vertex(3).Y = CSng(DimC)
                vertex(3).Z = CSng(DimA - DimD)
                vertex(4).Y = CSng(DimB - DimC)
                vertex(4).Z = CSng(DimA - DimD)
                vertex(5).Y = CSng(DimB - DimC)
                vertex(5).Z = 0
                vertex(6).Y = CSng(DimB)
                vertex(6).Z = 0
                vertex(7).Y = CSng(DimB)
                vertex(7).Z = CSng(DimA)
                vertex(8).Y = 0
                vertex(8).Z = CSng(DimA)
            Case BeamShape.T
                ' The web, DimB wide and centred on z = DimA/2, runs from y = 0 to DimD. The
                ' flange then runs from y = DimD to DimD + DimC across the full DimA.
                vertex(0).Y = 0
                vertex(0).Z = CSng(DimA / 2 + DimB / 2)
                vertex(1).Y = 0
                vertex(1).Z = CSng(DimA / 2 - DimB / 2)
                vertex(2).Y = CSng(DimD)
                vertex(2).Z = CSng(DimA / 2 - DimB / 2)
                vertex(3).Y = CSng(DimD)
                vertex(3).Z = 0
                vertex(4).Y = CSng(DimD + DimC)
                vertex(4).Z = 0
                vertex(5).Y = CSng(DimD + DimC)
                vertex(5).Z = CSng(DimA)
                vertex(6).Y = CSng(DimD)
                vertex(6).Z = CSng(DimA)
                vertex(7).Y = CSng(DimD)
                vertex(7).Z = CSng(DimA / 2 + DimB / 2)
                vertex(8).Y = 0
                vertex(8).Z = CSng(DimA / 2 + DimB / 2)
            Case BeamShape.L, BeamShape.LAxisAligned
                ' The vertical leg is DimC thick and runs along z from 0 to DimA. The horizontal
                ' leg is DimC thick and reaches y = DimB at the top.
                vertex(0).Y = 0
                vertex(0).Z = CSng(DimA)
                vertex(1).Y = 0
                vertex(1).Z = 0
                vertex(2).Y = CSng(DimC)
                vertex(2).Z = 0
                vertex(3).Y = CSng(DimC)
                vertex(3).Z = CSng(DimA - DimC)
                vertex(4).Y = CSng(DimB)
                vertex(4).Z = CSng(DimA - DimC)
                vertex(5).Y = CSng(DimB)
                vertex(5).Z = CSng(DimA)
                vertex(6).Y = 0
                vertex(6).Z = CSng(DimA)
            Case BeamShape.I
                ' Flanges DimC thick sit at y = 0 and y = DimA, each DimB wide in z, joined by a
                ' web DimD thick centred on z = DimB/2.
                vertex(0).Y = 0
                vertex(0).Z = CSng(DimB)
                vertex(1).Y = 0
                vertex(1).Z = 0
                vertex(2).Y = CSng(DimC)
                vertex(2).Z = 0
                vertex(3).Y = CSng(DimC)
                vertex(3).Z = CSng(DimB / 2 - DimD / 2)
                vertex(4).Y = CSng(DimA - DimC)
                vertex(4).Z = CSng(DimB / 2 - DimD / 2)
                vertex(5).Y = CSng(DimA - DimC)
                vertex(5).Z = 0
                vertex(6).Y = CSng(DimA)
                vertex(6).Z = 0
                vertex(7).Y = CSng(DimA)
                vertex(7).Z = CSng(DimB)
                vertex(8).Y = CSng(DimA - DimC)
                vertex(8).Z = CSng(DimB)
                vertex(9).Y = CSng(DimA - DimC)
                vertex(9).Z = CSng(DimB / 2 + DimD / 2)
                vertex(10).Y = CSng(DimC)
                vertex(10).Z = CSng(DimB / 2 + DimD / 2)
                vertex(11).Y = CSng(DimC)
                vertex(11).Z = CSng(DimB)
                vertex(12).Y = 0
                vertex(12).Z = CSng(DimB)
            Case BeamShape.RECT
                vertex(0).Y = 0
                vertex(0).Z = CSng(DimB)
                vertex(1).Y = 0
                vertex(1).Z = 0
                vertex(2).Y = CSng(DimA)
                vertex(2).Z = 0
                vertex(3).Y = CSng(DimA)
                vertex(3).Z = CSng(DimB)
                vertex(4).Y = 0
                vertex(4).Z = CSng(DimB)
            Case BeamShape.BOX
                ' The outer loop is vertices 0–4. The inner loop is vertices 5–9, inset by DimC on
                ' each side and traced in the opposite direction.
                vertex(0).Y = 0
                vertex(0).Z = CSng(DimB)
                vertex(1).Y = 0
                vertex(1).Z = 0
                vertex(2).Y = CSng(DimA)
                vertex(2).Z = 0
                vertex(3).Y = CSng(DimA)
                vertex(3).Z = CSng(DimB)
                vertex(4).Y = 0
                vertex(4).Z = CSng(DimB)
                vertex(5).Y = CSng(DimC)
                vertex(5).Z = CSng(DimB - DimC)
                vertex(6).Y = CSng(DimA - DimC)
                vertex(6).Z = CSng(DimB - DimC)
                vertex(7).Y = CSng(DimA - DimC)
                vertex(7).Z = CSng(DimC)
                vertex(8).Y = CSng(DimC)
                vertex(8).Z = CSng(DimC)
                vertex(9).Y = CSng(DimC)
                vertex(9).Z = CSng(DimB - DimC)
            Case BeamShape.ROUND_BAR
                ' Thirteen points walk the circle of radius DimA about the centre (DimA, DimA).
                ' They start and end at the top point (DimA, 2·DimA), so the polygon closes.
                vertex(0).Y = CSng(DimA + DimA * 0)
                vertex(0).Z = CSng(DimA + DimA * 1)
                vertex(1).Y = CSng(DimA + DimA * -0.5)
                vertex(1).Z = CSng(DimA + DimA * 0.8660256266593933)
                vertex(2).Y = CSng(DimA + DimA * -0.8660256266593933)
                vertex(2).Z = CSng(DimA + DimA * 0.5)
                vertex(3).Y = CSng(DimA + DimA * -1)
                vertex(3).Z = CSng(DimA + DimA * 0)
                vertex(4).Y = CSng(DimA + DimA * -0.8660256266593933)
                vertex(4).Z = CSng(DimA + DimA * -0.5)
                vertex(5).Y = CSng(DimA + DimA * -0.5)
                vertex(5).Z = CSng(DimA + DimA * -0.8660256266593933)
                vertex(6).Y = CSng(DimA + DimA * 0)
                vertex(6).Z = CSng(DimA + DimA * -1)
                vertex(7).Y = CSng(DimA + DimA * 0.5)
                vertex(7).Z = CSng(DimA + DimA * -0.8660256266593933)
                vertex(8).Y = CSng(DimA + DimA * 0.8660256266593933)
                vertex(8).Z = CSng(DimA + DimA * -0.5)
                vertex(9).Y = CSng(DimA + DimA * 1)
                vertex(9).Z = CSng(DimA + DimA * 0)
                vertex(10).Y = CSng(DimA + DimA * 0.8660256266593933)
                vertex(10).Z = CSng(DimA + DimA * 0.5)
                vertex(11).Y = CSng(DimA + DimA * 0.5)
                vertex(11).Z = CSng(DimA + DimA * 0.8660256266593933)
                vertex(12).Y = CSng(DimA + DimA * 0)
                vertex(12).Z = CSng(DimA + DimA * 1)
            Case BeamShape.TUBE
                vertex(0).Y = CSng(DimA + DimA * 0)
                vertex(0).Z = CSng(DimA + DimA * 1)
                vertex(1).Y = CSng(DimA + DimA * -0.5)
                vertex(1).Z = CSng(DimA + DimA * 0.8660256266593933)
                vertex(2).Y = CSng(DimA + DimA * -0.8660256266593933)
                vertex(2).Z = CSng(DimA + DimA * 0.5)
                vertex(3).Y = CSng(DimA + DimA * -1)
                vertex(3).Z = CSng(DimA + DimA * 0)
                vertex(4).Y = CSng(DimA + DimA * -0.8660256266593933)
                vertex(4).Z = CSng(DimA + DimA * -0.5)
                vertex(5).Y = CSng(DimA + DimA * -0.5)
                vertex(5).Z = CSng(DimA + DimA * -0.8660256266593933)
                vertex(6).Y = CSng(DimA + DimA * 0)
                vertex(6).Z = CSng(DimA + DimA * -1)
                vertex(7).Y = CSng(DimA + DimA * 0.5)
                vertex(7).Z = CSng(DimA + DimA * -0.8660256266593933)
                vertex(8).Y = CSng(DimA + DimA * 0.8660256266593933)
                vertex(8).Z = CSng(DimA + DimA * -0.5)
                vertex(9).Y = CSng(DimA + DimA * 1)
                vertex(9).Z = CSng(DimA + DimA * 0)
                vertex(10).Y = CSng(DimA + DimA * 0.8660256266593933)
                vertex(10).Z = CSng(DimA + DimA * 0.5)
                vertex(11).Y = CSng(DimA + DimA * 0.5)
                vertex(11).Z = CSng(DimA + DimA * 0.8660256266593933)
                vertex(12).Y = CSng(DimA + DimA * 0)
                vertex(12).Z = CSng(DimA + DimA * 1)
                ' Inner circle of radius DimB about the same centre, traced in the opposite
                ' direction to the outer circle and closed on its start.
                vertex(13).Y = CSng(DimA + DimB * 0)
                vertex(13).Z = CSng(DimA + DimB * 1)
                vertex(14).Y = CSng(DimA + DimB * 0.5)
                vertex(14).Z = CSng(DimA + DimB * 0.8660256266593933)
                vertex(15).Y = CSng(DimA + DimB * 0.8660256266593933)
                vertex(15).Z = CSng(DimA + DimB * 0.5)
                vertex(16).Y = CSng(DimA + DimB * 1)
                vertex(16).Z = CSng(DimA + DimB * 0)
                vertex(17).Y = CSng(DimA + DimB * 0.8660256266593933)
                vertex(17).Z = CSng(DimA + DimB * -0.5)
                vertex(18).Y = CSng(DimA + DimB * 0.5)
                vertex(18).Z = CSng(DimA + DimB * -0.8660256266593933)
                vertex(19).Y = CSng(DimA + DimB * 0)
                vertex(19).Z = CSng(DimA + DimB * -1)
                vertex(20).Y = CSng(DimA + DimB * -0.5)
                vertex(20).Z = CSng(DimA + DimB * -0.8660256266593933)
                vertex(21).Y = CSng(DimA + DimB * -0.8660256266593933)
                vertex(21).Z = CSng(DimA + DimB * -0.5)
                vertex(22).Y = CSng(DimA + DimB * -1)
                vertex(22).Z = CSng(DimA + DimB * 0)
                vertex(23).Y = CSng(DimA + DimB * -0.8660256266593933)
                vertex(23).Z = CSng(DimA + DimB * 0.5)
                vertex(24).Y = CSng(DimA + DimB * -0.5)
                vertex(24).Z = CSng(DimA + DimB * 0.8660256266593933)
                vertex(25).Y = CSng(DimA + DimB * 0)
                vertex(25).Z = CSng(DimA + DimB * 1)
            Case BeamShape.GENERAL
                Dim amax As Double
                Dim bmax As Double
                ' Draws a rectangle spanning ±amax in y and ±bmax in z, sized by
                ' ElementFacesForRendering.GeneralBeamSectionSides from the stored area and second
                ' moments. It is already centred, so it is not transformed below.
                ElementFacesForRendering.GeneralBeamSectionSides(GeneralArea, GeneralIVV, GeneralIWW, amax, bmax)
                vertex(0).Y = CSng(-amax)
                vertex(0).Z = CSng(bmax)
                vertex(1).Y = CSng(-amax)
                vertex(1).Z = CSng(-bmax)
                vertex(2).Y = CSng(amax)
                vertex(2).Z = CSng(-bmax)
                vertex(3).Y = CSng(amax)
                vertex(3).Z = CSng(bmax)
                vertex(4).Y = CSng(-amax)
                vertex(4).Z = CSng(bmax)
        End Select
        ' Moves every vertex, closing ones included, from the corner frame to element-centroidal
        ' axes. Vector3 holds Single values, so each pair is widened to Double for the transform
        ' and narrowed back with CSng.
        If ShapeId <> BeamShape.None And Not ShapeId = BeamShape.GENERAL Then
            For i As Integer = 0 To numCorners
                Dim coord As Double = vertex(i).Y
                Dim z As Double = vertex(i).Z
                CornerToElementCentroidal(coord, z)
                vertex(i).Y = CSng(coord)
                vertex(i).Z = CSng(z)
            Next i
        End If
        Return vertex
    End Function

    ''' <summary>
    ''' Facet counts per face of a beam element, chosen by material type. Face 1 has as many facets
    ''' as GraphicsCorners has corners for the matching shape, and Plate has 1. Other faces use
    ''' smaller per-type counts. A type not listed returns Nothing, which is 0 for an Integer.
    ''' </summary>
    Public Overloads Shared Function NumberOfFacetsOnFace(thisElement As ElementWrapper, faceID As Integer) As Integer
        If (faceID = 1) Then
            Select Case thisElement.MaterialNeverNone().GeometricType
                Case MaterialTypeType.CSection
                    Return 8
                Case MaterialTypeType.TSection
                    Return 8
                Case MaterialTypeType.LSection, MaterialTypeType.LSectionAxisAligned
                    Return 6
                Case MaterialTypeType.ISection
                    Return 12
                Case MaterialTypeType.RectangularBar
                    Return 4
                Case MaterialTypeType.RectangularTube
                    Return 9
                Case MaterialTypeType.CircularBar
                    Return 12
                Case MaterialTypeType.CircularTube
                    Return 25
                Case MaterialTypeType.UniformGeneralSection
                    Return 4
                Case MaterialTypeType.Plate
                    Return 1
            End Select
            Return Nothing
        End If
        ' Counts for every face other than face 1.
        Select Case thisElement.MaterialNeverNone().GeometricType
            Case MaterialTypeType.CSection
                Return 3
            Case MaterialTypeType.TSection
                Return 2
            Case MaterialTypeType.LSection, MaterialTypeType.LSectionAxisAligned
                Return 2
            Case MaterialTypeType.ISection
                Return 3
            Case MaterialTypeType.RectangularBar
                Return 1
            Case MaterialTypeType.RectangularTube
                Return 4
            Case MaterialTypeType.CircularBar
                Return 5
            Case MaterialTypeType.CircularTube
                Return 12
            Case MaterialTypeType.UniformGeneralSection
                Return 1
            Case MaterialTypeType.Plate
                Return 0
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Marks which outline vertices (indexed as in GraphicsCorners) carry stress points 1 to 4 as
    ''' numbered by Coords, marks the closing vertex 1 again, and returns the corner count. GENERAL
    ''' marks nothing and returns 4. For None no Case returns, so the Integer default 0 comes back.
    ''' </summary>
    Public Function BeamCornersStressPoints(ByRef StressPoints() As Integer) As Integer
        ' Cleared first so that unmarked vertices read 0. The array must reach the highest index
        ' written: 12 for I, ROUND_BAR and TUBE, 8 for C and T.
        Array.Clear(StressPoints, 0, StressPoints.Length)

        Select Case ShapeId
            Case BeamShape.C
                StressPoints(0) = 1
                StressPoints(1) = 2
                ' Vertices 6 and 7 are the outer corners (DimB, 0) and (DimB, DimA), matching
                ' Coords points 3 and 4.
                StressPoints(6) = 3
                StressPoints(7) = 4
                StressPoints(8) = 1
                Return 8
            Case BeamShape.T
                StressPoints(0) = 1
                StressPoints(1) = 2
                StressPoints(4) = 3
                StressPoints(5) = 4
                StressPoints(8) = 1
                Return 8
            Case BeamShape.L, BeamShape.LAxisAligned
                StressPoints(0) = 1
                StressPoints(1) = 2
                StressPoints(4) = 3
                StressPoints(5) = 4
                StressPoints(6) = 1
                Return 6
            Case BeamShape.I
                StressPoints(0) = 1
                StressPoints(1) = 2
                StressPoints(6) = 3
                StressPoints(7) = 4
                StressPoints(12) = 1
                Return 12
            Case BeamShape.RECT
                StressPoints(0) = 1
                StressPoints(1) = 2
                StressPoints(2) = 3
                StressPoints(3) = 4
                StressPoints(4) = 1
                Return 4
            Case BeamShape.BOX
                StressPoints(0) = 1
                StressPoints(1) = 2
                StressPoints(2) = 3
                StressPoints(3) = 4
                StressPoints(4) = 1
                ' Only the outer loop (0–4) carries stress points; inner-loop indices 5–9 stay 0,
                ' while the returned 9 counts both loops.
                Return 9
            Case BeamShape.ROUND_BAR
                StressPoints(0) = 1
                ' Every third vertex of the twelve-step circle is a stress point. Vertices 0, 3, 6
                ' and 9 are the top, y = 0, bottom and y = 2·DimA points, matching Coords.
                StressPoints(3) = 2
                StressPoints(6) = 3
                StressPoints(9) = 4
                StressPoints(12) = 1
                Return 12
            Case BeamShape.TUBE
                StressPoints(0) = 1
                StressPoints(3) = 2
                StressPoints(6) = 3
                StressPoints(9) = 4
                StressPoints(12) = 1
                Return 25
            Case BeamShape.GENERAL
                Return 4
        End Select
    End Function

    ''' <summary>
    ''' Converts a corner-frame point to element-centroidal axes: it subtracts the centroid, then
    ''' rotates by AngleOrthogonalToElement in polar form. The angle is set so that r·sin(angle) and
    ''' −r·cos(angle) give back the shifted point when there is no rotation. Example for RECT 4 by
    ''' 2: the centroid is (2, 1), so corner (0, 0) becomes (−2, −1).
    ''' </summary>
    Private Sub CornerToElementCentroidal(ByRef CoordY As Double, ByRef CoordZ As Double)
        Dim centY As Double
        Dim centZ As Double

        CentroidCorner(centY, centZ)
        CoordY = CoordY - centY
        CoordZ = CoordZ - centZ

        Dim CornerToCPts As Double = Math.Sqrt(Math.Pow(CoordY, 2) + Math.Pow(CoordZ, 2))
        Dim angle As Double
        ' At the centroid itself r is 0, so angle stays 0 and the point maps to (0, 0). The two
        ' branches split on the sign of y because Asin alone covers only half the circle.
        If CornerToCPts > 0 Then
            If CoordY >= 0 Then
                angle = Math.PI / 2 + Math.Asin(CoordZ / CornerToCPts)
            Else
                angle = 3 * Math.PI / 2 - Math.Asin(CoordZ / CornerToCPts)
            End If
        End If

        ' Subtracting the element angle turns the point by −θ in this polar convention. For every
        ' shape but L, θ is 0 and only the shift remains.
        angle = angle - Me.AngleOrthogonalToElement()

        CoordY = CornerToCPts * Math.Sin(angle)
        CoordZ = -CornerToCPts * Math.Cos(angle)
    End Sub

    ''' <summary>
    ''' Rough size of the section in the units of the dimensions. It is the sum of the main
    ''' dimensions for C, T, L and GENERAL, their average for I, BOX and RECT, and the outer radius
    ''' for circles.
    ''' </summary>
    Public Function MaximumRadius() As Double
        Dim maxRadius As Double
        Dim sumDim As Double
        Dim avDim As Double

        Select Case ShapeId
            Case BeamShape.C
                maxRadius = DimA + DimB
            Case BeamShape.T
                maxRadius = DimA + DimD + DimC
            Case BeamShape.L, BeamShape.LAxisAligned
                maxRadius = DimA + DimB
            Case BeamShape.I
                sumDim = DimA + DimB
                avDim = sumDim / 2
                maxRadius = avDim
            Case BeamShape.BOX, BeamShape.RECT
                sumDim = DimA + DimB
                avDim = sumDim / 2
                maxRadius = avDim
            Case BeamShape.TUBE, BeamShape.ROUND_BAR
                maxRadius = DimA
            Case BeamShape.GENERAL
                Dim b As Double
                Dim c As Double
                ' Adds the two half-sizes that also size the GENERAL outline in GraphicsCorners.
                Call ElementFacesForRendering.GeneralBeamSectionSides(GeneralArea, GeneralIVV, GeneralIWW, b, c)
                maxRadius = b + c
            Case BeamShape.None
                maxRadius = 0
        End Select
        Return maxRadius
    End Function

    ''' <summary>
    ''' Corner-frame coordinates of stress points 1 to 4, all on the outer outline; for circles they
    ''' are the top, y = 0, bottom and y = 2·DimA points. Other ids, GENERAL and None leave YVal and
    ''' ZVal unchanged. PointID is passed ByRef but never modified.
    ''' </summary>
    Private Sub Coords(ByRef PointID As Integer, ByRef YVal As Double, ByRef ZVal As Double)
        Select Case ShapeId
            Case BeamShape.C
                Select Case PointID
                    Case 1
                        YVal = 0
                        ZVal = DimA
                    Case 2
                        YVal = 0
                        ZVal = 0
                    Case 3
                        YVal = DimB
                        ZVal = 0
                    Case 4
                        YVal = DimB
                        ZVal = DimA
                End Select
            Case BeamShape.T
                Select Case PointID
                    Case 1
                        YVal = 0
                        ' Points 1 and 2 are the bottom corners of the web at y = 0; points 3 and
                        ' 4 are the far corners of the flange.
                        ZVal = DimA / 2 + DimB / 2
                    Case 2
                        YVal = 0
                        ZVal = DimA / 2 - DimB / 2
                    Case 3
                        YVal = DimD + DimC
                        ZVal = 0
                    Case 4
                        YVal = DimD + DimC
                        ZVal = DimA
                End Select
            Case BeamShape.L, BeamShape.LAxisAligned
                Select Case PointID
                    Case 1
                        YVal = 0
                        ZVal = DimA
                    Case 2
                        YVal = 0
                        ZVal = 0
                    Case 3
                        YVal = DimB
                        ' Point 3 is the underside of the horizontal leg's tip, at (DimB, DimA −
                        ' DimC).
                        ZVal = DimA - DimC
                    Case 4
                        YVal = DimB
                        ZVal = DimA
                End Select
            Case BeamShape.I
                Select Case PointID
                    Case 1
                        YVal = 0
                        ZVal = DimB
                    Case 2
                        YVal = 0
                        ZVal = 0
                    Case 3
                        YVal = DimA
                        ZVal = 0
                    Case 4
                        YVal = DimA
                        ZVal = DimB
                End Select
            Case BeamShape.BOX
                Select Case PointID
                    Case 1
                        YVal = 0
                        ZVal = DimB
                    Case 2
                        YVal = 0
                        ZVal = 0
                    Case 3
                        YVal = DimA
                        ZVal = 0
                    Case 4
                        YVal = DimA
                        ZVal = DimB
                End Select
            Case BeamShape.RECT
                Select Case PointID
                    Case 1
                        YVal = 0
                        ZVal = DimB
                    Case 2
                        YVal = 0
                        ZVal = 0
                    Case 3
                        YVal = DimA
                        ZVal = 0
                    Case 4
                        YVal = DimA
                        ZVal = DimB
                End Select
            Case BeamShape.TUBE
                Select Case PointID
                    Case 1
                        ' DimA is the radius here, so each point lies DimA from the centre (DimA,
                        ' DimA).
                        YVal = DimA
                        ZVal = 2 * DimA
                    Case 2
                        YVal = 0
                        ZVal = DimA
                    Case 3
                        YVal = DimA
                        ZVal = 0
                    Case 4
                        YVal = 2 * DimA
                        ZVal = DimA
                End Select
            Case BeamShape.ROUND_BAR
                Select Case PointID
                    Case 1
                        YVal = DimA
                        ZVal = 2 * DimA
                    Case 2
                        YVal = 0
                        ZVal = DimA
                    Case 3
                        YVal = DimA
                        ZVal = 0
                    Case 4
                        YVal = 2 * DimA
                        ZVal = DimA
                End Select
        End Select
    End Sub

End Class
