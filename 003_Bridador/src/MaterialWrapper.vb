''' <summary>
''' Wraps a MaterialProperties object so that element code can read material data through one
''' interface, and derives section, stiffness, electromagnetic and failure quantities from those
''' values. Almost every member forwards to ActualMaterial. The derived values are chosen by the
''' material's type enums: GeometricType picks the beam-section formula, MechanicalType picks the
''' laminate or orthotropic branches, EMType picks the permittivity source and FailureType picks the
''' failure criterion. Area, principal inertias and torsion constant all go through
''' BeamShapeParameters first and then through BeamShapes. Only a uniform general section falls back
''' to stored values instead. A wrapper built from Nothing still works, reading defaults, and
''' reports itself through IsNothing.
''' </summary>
Friend Class MaterialWrapper

    ''' <summary>
    ''' Every member reads through this field, and the constructor always assigns it, so it is never
    ''' Nothing after construction.
    ''' </summary>
    Public ActualMaterial As MaterialProperties
    ''' <summary>
    ''' Set only when the constructor received Nothing; it drives IsNothing and the empty ToString
    ''' result.
    ''' </summary>
    Private NotARealMaterial As Boolean

    ''' <summary>
    ''' A Nothing argument still gives a usable wrapper whose reads go to a default-constructed
    ''' MaterialProperties, so callers need no null checks before reading properties.
    ''' </summary>
    Public Sub New(materialObject As MaterialProperties)
        If materialObject Is Nothing Then
            'Used by an update procedure to make sure values are carried to the table
            ActualMaterial = New MaterialProperties()
            NotARealMaterial = True
        Else
            ActualMaterial = materialObject
        End If
    End Sub

    Public ReadOnly Property GeometricType() As MaterialTypeType
        Get
            Return ActualMaterial.GeometricType
        End Get
    End Property

    Public ReadOnly Property MechanicalType() As MaterialTypeType
        Get
            Return ActualMaterial.MechanicalType
        End Get
    End Property

    Public ReadOnly Property DensityType() As MaterialTypeType
        Get
            Return ActualMaterial.DensityType
        End Get
    End Property

    Public ReadOnly Property PlasticType() As MaterialTypeType
        Get
            Return ActualMaterial.PlasticType
        End Get
    End Property

    Public ReadOnly Property ThermalType() As MaterialTypeType
        Get
            Return ActualMaterial.ThermalType
        End Get
    End Property

    Public ReadOnly Property EMType() As MaterialTypeType
        Get
            Return ActualMaterial.EMType
        End Get
    End Property

    Public ReadOnly Property FailureType() As MaterialTypeType
        Get
            Return ActualMaterial.FailureType
        End Get
    End Property

    Public ReadOnly Property PiezoelectricType() As MaterialTypeType
        Get
            Return ActualMaterial.PiezoElectricType
        End Get
    End Property

    Public ReadOnly Property CcxType() As MaterialTypeType
        Get
            Return ActualMaterial.CcxType
        End Get
    End Property

    Public Function CalcProp(ByVal propertyId As MaterialProp) As Double
        Return ActualMaterial.CalcProp(propertyId)
    End Function

    ''' <summary>
    ''' Default property, so code inside the class can write Me(id) as shorthand for Prop(id), as
    ''' ElasticityMatrixMembrane does.
    ''' </summary>
    Default Public ReadOnly Property Prop(ByVal PropertyID As MaterialProp) As Double
        Get
            Return ActualMaterial.Prop(PropertyID)
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return ActualMaterial.Name
        End Get
    End Property

    ''' <summary>
    ''' Standard shapes get BeamShapes.Shape_Area from the shape id and dimensions; a uniform
    ''' general section uses its stored Area; every other geometric type gives 0. CalcPrincIyy,
    ''' CalcPrincIzz and CalcTorsionConstant follow the same three-way pattern.
    ''' </summary>
    Function CalcArea() As Double
        Dim ShapeId As Integer, dimA As Double, dimB As Double, dimC As Double, dimD As Double
        If BeamShapeParameters(ShapeId, dimA, dimB, dimC, dimD) Then
            Return BeamShapes.Shape_Area(ShapeId, dimA, dimB, dimC, dimD)
        ElseIf GeometricType = MaterialTypeType.UniformGeneralSection Then
            Return Prop(MaterialProp.Area)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Works straight from the stored dimensions rather than through BeamShapes, and for tubes adds
    ''' the inner boundary to the outer one. Example: a rectangular tube with a=100, b=50 and
    ''' thickness 5 gives 300 outside plus 2*90+2*40=260 inside, 560 in total; a circular tube with
    ''' OD 20 and ID 10 gives pi*30, about 94.25.
    ''' </summary>
    Function CalcPerimeter() As Double

        Select Case GeometricType
            Case MaterialTypeType.UniformGeneralSection
                Return Prop(MaterialProp.Perimeter)
            Case MaterialTypeType.CircularTube
                Return Math.PI * Prop(MaterialProp.RoundOD) + Math.PI * Prop(MaterialProp.RoundID)
            Case MaterialTypeType.CircularBar
                Return Math.PI * Prop(MaterialProp.RoundOD)
            Case MaterialTypeType.CSection
                Return 2 * Prop(MaterialProp.Ca) + Prop(MaterialProp.Cb) + 2 * Prop(MaterialProp.Cc) + Prop(MaterialProp.Cb) - 2 * Prop(MaterialProp.Cc) + 2 * (Prop(MaterialProp.Ca) - Prop(MaterialProp.Cd))
            Case MaterialTypeType.ISection
                Return 2 * Prop(MaterialProp.Ib) + 2 * Prop(MaterialProp.Ia) + 2 * (Prop(MaterialProp.Ib) - Prop(MaterialProp.Id))
            Case MaterialTypeType.LSection
                Return 2 * Prop(MaterialProp.La) + 2 * Prop(MaterialProp.Lb)
            Case MaterialTypeType.TSection
                Return 2 * Prop(MaterialProp.Ta) + 2 * Prop(MaterialProp.Tc) + 2 * Prop(MaterialProp.Td)
            Case MaterialTypeType.RectangularBar
                Return 2 * Prop(MaterialProp.Recta) + 2 * Prop(MaterialProp.Rectb)
            Case MaterialTypeType.RectangularTube
                Return 2 * Prop(MaterialProp.Recta) + 2 * Prop(MaterialProp.Rectb) + 2 * (Prop(MaterialProp.Recta) - 2 * Prop(MaterialProp.RectThickness)) + 2 * (Prop(MaterialProp.Rectb) - 2 * Prop(MaterialProp.RectThickness))
            ' Types without a formula here, including non-section geometries, report a perimeter
            ' of 0.
            Case Else
                Return 0
        End Select

    End Function

    Public Function CalcPrincIyy() As Double
        Dim ShapeId As Integer, dimA As Double, dimB As Double, dimC As Double, dimD As Double
        If BeamShapeParameters(ShapeId, dimA, dimB, dimC, dimD) Then
            ' Shape-id path; the ElseIf below handles the one type that stores its inertia
            ' directly.
            Return BeamShapes.Princ_Iyy(ShapeId, dimA, dimB, dimC, dimD)
        ElseIf GeometricType = MaterialTypeType.UniformGeneralSection Then
            Return Prop(MaterialProp.Iyy)
        Else
            Return 0
        End If
    End Function

    Public Function CalcPrincIzz() As Double
        Dim ShapeId As Integer, dimA As Double, dimB As Double, dimC As Double, dimD As Double
        If BeamShapeParameters(ShapeId, dimA, dimB, dimC, dimD) Then
            Return BeamShapes.Princ_Izz(ShapeId, dimA, dimB, dimC, dimD)
        ElseIf GeometricType = MaterialTypeType.UniformGeneralSection Then
            Return Prop(MaterialProp.Izz)
        Else
            Return 0
        End If
    End Function

    Public Function CalcTorsionConstant() As Double
        Dim ShapeId As Integer, dimA As Double, dimB As Double, dimC As Double, dimD As Double
        If BeamShapeParameters(ShapeId, dimA, dimB, dimC, dimD) Then
            ' Shape path first, then the stored torsion constant of a general section, else 0.
            Return BeamShapes.Shape_J(ShapeId, dimA, dimB, dimC, dimD)
        ElseIf GeometricType = MaterialTypeType.UniformGeneralSection Then
            Return Prop(MaterialProp.TorsionConstant)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Builds the in-plane stress-strain matrix. The size is 4x4 when isAxi is set or the
    ''' LastGeometric property is nonzero, and 3x3 otherwise. Orthotropic and isotropic plane-stress
    ''' branches fill only the 3x3 case.
    ''' </summary>
    Public Function ElasticityMatrixMembrane(ByVal isAxi As Boolean) As LittleMatrix

        Dim E, p As Double
        E = CalcProp(MaterialProp.FirstMechanical)
        p = Me(MaterialProp.PoissonRatio)

        Dim isGeometric As Boolean
        ' Any nonzero value in this property switches to the 4x4 form, whatever the element asks
        ' for.
        isGeometric = (Me(MaterialProp.LastGeometric) <> 0)

        Dim dimension As Integer
        If (isAxi Or isGeometric) Then
            'Does not depend on point element vs. beam element, local axis, etc.
            dimension = 4
        Else
            'Point element reference frame, fibre angle = 0
            dimension = 3
        End If

        Dim rtrn As LittleMatrix
        rtrn = New LittleMatrix(dimension, dimension)

        If (isAxi Or isGeometric) Then

            'Pure 2D elasticity or plate analogy with through-thickness effects taken
            'into account.
            rtrn(1, 1) = E * (1 - p) / ((1 + p) * (1 - 2 * p))
            ' The shared denominator (1+p)(1-2p) is zero at p=0.5, so Poisson's ratio must stay
            ' below 0.5 here. Example: E=200 and p=0.3 give (1,1)=140/0.52, about 269.2, and
            ' (1,2)=60/0.52, about 115.4.
            rtrn(1, 2) = E * p / ((1 + p) * (1 - 2 * p))
            rtrn(2, 1) = rtrn(1, 2)
            rtrn(2, 2) = rtrn(1, 1)
            ' Shear term G=E/(2(1+p)); with E=200 and p=0.3 this is about 76.9.
            rtrn(3, 3) = E / (2 * (1 + p))
            ' The fourth row and column couple the extra normal strain to both in-plane normal
            ' strains with the same off-diagonal value, and (4,4) equals (1,1). The shear term in
            ' row 3 stays uncoupled from it.
            rtrn(1, 4) = rtrn(1, 2)
            rtrn(2, 4) = rtrn(1, 2)
            rtrn(4, 1) = rtrn(1, 2)
            rtrn(4, 2) = rtrn(1, 2)
            rtrn(4, 4) = rtrn(1, 1)

        Else

            If (MechanicalType = MaterialTypeType.Orthotropic And Not isGeometric) Then
                'Orthotropic plane stress

                Dim Ef1, Ef2, Nf12, Nf21, G12 As Double
                Ef1 = Me(MaterialProp.YoungsModulusU)
                Ef2 = Me(MaterialProp.YoungsModulusV)
                Nf12 = Me(MaterialProp.PoissonRatioUV)
                G12 = Me(MaterialProp.ShearModulusUV)

                ' Reciprocity gives Nf21 from Nf12, which keeps the matrix symmetric because
                ' Nf21*Ef1 equals Nf12*Ef2. Ef1 must be nonzero. Example: Ef1=140, Ef2=10 and
                ' Nf12=0.3 give Nf21 of about 0.0214, a denominator of about 0.9936, (1,1) about
                ' 140.9, (2,2) about 10.06 and (1,2) about 3.02.
                Nf21 = Nf12 * Ef2 / Ef1

                rtrn(1, 1) = Ef1 / (1 - Nf12 * Nf21)
                rtrn(1, 2) = Nf21 * Ef1 / (1 - Nf12 * Nf21)
                rtrn(2, 1) = Nf21 * Ef1 / (1 - Nf12 * Nf21)
                rtrn(2, 2) = Ef2 / (1 - Nf12 * Nf21)
                rtrn(3, 3) = G12

            Else

                'Isotropic plane stress
                If Not isGeometric Then
                    ' Isotropic plane stress needs p^2 below 1. Example: E=200 and p=0.3 give
                    ' (1,1)=200/0.91, about 219.8, and (1,2) about 65.9.
                    rtrn(1, 1) = E / (1 - p ^ 2)
                    rtrn(1, 2) = p * E / (1 - p ^ 2)
                    rtrn(2, 1) = p * E / (1 - p ^ 2)
                    rtrn(2, 2) = E / (1 - p ^ 2)
                    rtrn(3, 3) = E / (2 * (1 + p))
                End If

            End If

        End If

        Return rtrn

    End Function

    ''' <summary>
    ''' Solid stiffness, piezoelectric and laminate-symmetry queries pass straight through to the
    ''' wrapped material.
    ''' </summary>
    Public Function MaterialStiffnessMatrixSolid() As Tensor4thOrder
        Return ActualMaterial.ElasticityTensorSolid()
    End Function

    Public Function PiezoelectricEMatrixSolid() As LittleMatrix
        Return ActualMaterial.PiezoelectricEMatrixSolid()
    End Function

    Public Function SymmetricLaminate() As Boolean
        Return ActualMaterial.SymmetricLaminate()
    End Function

    ''' <summary>
    ''' A non-laminate counts as one layer, which matches ThickNess returning the whole
    ''' FirstGeometric thickness for it.
    ''' </summary>
    Public ReadOnly Property NumberOfLayers() As Integer
        Get
            If MechanicalType = MaterialTypeType.Laminate Then
                Return ActualMaterial.NumberOfLayers
            Else
                Return 1
            End If
        End Get
    End Property

    ''' <summary>
    ''' For a non-laminate, the layer number is ignored and the full thickness is returned for any
    ''' LayerNum.
    ''' </summary>
    Public ReadOnly Property ThickNess(ByVal LayerNum As Integer) As Double
        Get
            If MechanicalType = MaterialTypeType.Laminate Then
                Return ActualMaterial.Thickness(LayerNum)
            Else
                Return Prop(MaterialProp.FirstGeometric)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gives the through-thickness position of a point in a layer, measured from the node surface.
    ''' layerT runs from -1 at the layer's lower face to +1 at its upper face. Example: a total
    ''' thickness of 3, offset 0, layers 1 thick each, layerNo 2 and layerT 0 give -1.5+1+0.5=0.
    ''' </summary>
    ReadOnly Property ShellWCoordinateFromNodeSurface(layerNo As Integer, shellOffset As Double, layerT As Double) As Double
        Get
            'First we get the top of the shell
            Dim wLoc As Double
            ' Starts at the face lying half the total thickness below the node surface, shifted by
            ' shellOffset.
            wLoc = -CalcProp(MaterialProp.FirstGeometric) / 2 + shellOffset
            'Then we add the thicknesses of all the preceding layers
            For i = 1 To layerNo - 1
                wLoc += ThickNess(i)
            Next
            'finally, we add half of the thickness of the layer times 1+/- layerT
            wLoc += (layerT + 1) / 2 * ThickNess(layerNo)
            Return wLoc
        End Get
    End Property

    Public ReadOnly Property FibreAngle(ByVal LayerNum As Integer) As Double
        Get
            If MechanicalType = MaterialTypeType.Laminate Then
                Return ActualMaterial.FibreAngle(LayerNum)
            Else
                'Material has only one layer in this case but
                '   caller should not be asking for it if the
                '   material is not a laminate
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Temperature-dependent thermal values are evaluated by the wrapped material at the given
    ''' average temperature.
    ''' </summary>
    Function CalcThermalConductivity(ByVal Tavg As Double) As Double
        Return ActualMaterial.CalcThermalConductivity(Tavg)
    End Function

    Function CalcThermalConductivityU(ByVal Tavg As Double) As Double
        Return ActualMaterial.CalcThermalConductivityU(Tavg)
    End Function

    Function CalcThermalConductivityV(ByVal Tavg As Double) As Double
        Return ActualMaterial.CalcThermalConductivityV(Tavg)
    End Function

    Function CalcThermalConductivityW(ByVal Tavg As Double) As Double
        Return ActualMaterial.CalcThermalConductivityW(Tavg)
    End Function

    Function CalcSpecificHeat(ByVal Tavg As Double) As Double
        Return ActualMaterial.CalcSpecificHeat(Tavg)
    End Function

    ''' <summary>
    ''' The material's relative permittivity is scaled by PermittivityOfFreeSpaceSI. An isotropic EM
    ''' material uses FirstEM for both X and Y, while an orthotropic one uses the U value here and
    ''' the V value in CalcPermittivity2DY. Other EM types reach no Return, so the function yields
    ''' the Double default of 0.
    ''' </summary>
    Public Function CalcPermittivity2DX() As Double
        Select Case EMType
            Case MaterialTypeType.IsotropicEM
                Return Prop(MaterialProp.FirstEM) * PermittivityOfFreeSpaceSI
            Case MaterialTypeType.OrthotropicEM
                Return Prop(MaterialProp.Permittivity11_U) * PermittivityOfFreeSpaceSI
        End Select
    End Function

    Public Function CalcPermittivity2DY() As Double
        Select Case EMType
            Case MaterialTypeType.IsotropicEM
                Return Prop(MaterialProp.FirstEM) * PermittivityOfFreeSpaceSI
            Case MaterialTypeType.OrthotropicEM
                Return Prop(MaterialProp.Permittivity22_V) * PermittivityOfFreeSpaceSI
        End Select
    End Function

    Public Function PermittivityMatrix3D() As LittleMatrix
        Return ActualMaterial.PermittivityMatrix3D()
    End Function

    Public Function CalcConductivity(ByVal temperature As Double) As Double
        Return ActualMaterial.CalcConductivity(temperature)
    End Function

    ''' <summary>
    ''' The X, Y and Z conductivities map to the material's U, V and W axes.
    ''' </summary>
    Function CalcConductivityX(ByVal temperature As Double) As Double
        Return ActualMaterial.CalcConductivityU(temperature)
    End Function

    Function CalcConductivityY(ByVal temperature As Double) As Double
        Return ActualMaterial.CalcConductivityV(temperature)
    End Function

    Function CalcConductivityZ(ByVal temperature As Double) As Double
        Return ActualMaterial.CalcConductivityW(temperature)
    End Function

    Public ReadOnly Property IsNothing() As Boolean
        Get
            Return NotARealMaterial
        End Get
    End Property

    ''' <summary>
    ''' A placeholder wrapper shows as an empty string, so an empty row shows no name.
    ''' </summary>
    Public Overrides Function ToString() As String
        If IsNothing Then
            Return ""
        Else
            Return Name
        End If
    End Function

    ''' <summary>
    ''' Returns the factor by which the stress state s could be scaled before failure. For von Mises
    ''' this is FirstFailure divided by the equivalent stress, so a strength of 250 against 100
    ''' gives 2.5. Any other failure type throws.
    ''' </summary>
    Public Function FactorOfSafety(s As Vector6) As Double
        Select Case FailureType
            Case MaterialTypeType.VonMises
                FactorOfSafety = Prop(MaterialProp.FirstFailure) / SolutionVariableCollection.VonMisesEquivalentStress(s)
            Case MaterialTypeType.TsaiWu
                Dim FT As Double = 1 / Prop(MaterialProp.TensileStrength1) - 1 / Prop(MaterialProp.CompressiveStrength1)  'Assume CS1 is negative
                Dim FC As Double = 1 / Prop(MaterialProp.TensileStrength2) - 1 / Prop(MaterialProp.CompressiveStrength2)  'Assume CRS2 is negative
                Dim FF As Double = 1 / (Prop(MaterialProp.TensileStrength1) * Prop(MaterialProp.CompressiveStrength1))
                Dim FG As Double = 1 / (Prop(MaterialProp.TensileStrength2) * Prop(MaterialProp.CompressiveStrength2))
                Dim FS As Double = 1 / (Prop(MaterialProp.ShearStrength12)) ^ 2
                Dim FFG As Double = Prop(MaterialProp.LastFailure) * Math.Sqrt(FF * FG)
                Dim Faa As Double = FF * (s.XX ^ 2) + FG * (s.YY ^ 2) + 2 * FFG * s.XX * s.YY + FS * (s.XY ^ 2)    'FFG is estimated per Tsai
                Dim Fa As Double = FT * s.XX + FC * s.YY
                ' Scaling s by k turns the Tsai-Wu index into Faa*k^2 + Fa*k, and this is the
                ' positive root of Faa*k^2 + Fa*k - 1 = 0, the scale at which the index reaches 1.
                FactorOfSafety = (-Fa + Math.Sqrt(Fa ^ 2 + 4 * Faa)) / (2 * Faa)
            Case Else
                Throw New Exception("E987345")
        End Select
        ' A zero equivalent stress or a zero Faa gives infinity or NaN; it is replaced by a fixed
        ' large finite value so callers always get a usable number.
        If CommonUtilities.IsNaNOrInfinity(FactorOfSafety) Then
            FactorOfSafety = 1.0633823966279327E+37
        End If
    End Function

    Public ReadOnly Property IsSpringDamperGap() As Boolean
        Get
            Return ActualMaterial.IsSpring6DofSpringDamperGap
        End Get
    End Property

    ''' <summary>
    ''' Converts GeometricType into a BeamShapes shape id plus up to four dimensions, with unused
    ''' ones set to 0. Circular sections store diameters but pass radii, so a tube with OD 20 and ID
    ''' 10 gives id -7, dimA 10 and dimB 5. It returns False with everything zeroed for any other
    ''' type, including a uniform general section, which is what sends the Calc methods to their
    ''' stored-value fallback.
    ''' </summary>
    Public Function BeamShapeParameters(ByRef shapeId As Integer, ByRef dimA As Double, ByRef dimB As Double, ByRef dimC As Double, ByRef dimD As Double) As Boolean
        Select Case GeometricType
            Case MaterialTypeType.CSection
                shapeId = -1
                dimA = Prop(MaterialProp.Ca)
                dimB = Prop(MaterialProp.Cb)
                dimC = Prop(MaterialProp.Cc)
                dimD = Prop(MaterialProp.Cd)
            Case MaterialTypeType.TSection
                shapeId = -2
                dimA = Prop(MaterialProp.Ta)
                dimB = Prop(MaterialProp.Tb)
                dimC = Prop(MaterialProp.Tc)
                dimD = Prop(MaterialProp.Td)
            Case MaterialTypeType.LSection
                shapeId = -3
                dimA = Prop(MaterialProp.La)
                dimB = Prop(MaterialProp.Lb)
                dimC = Prop(MaterialProp.Lc)
                dimD = 0
            Case MaterialTypeType.ISection
                shapeId = -4
                dimA = Prop(MaterialProp.Ia)
                dimB = Prop(MaterialProp.Ib)
                dimC = Prop(MaterialProp.Ic)
                dimD = Prop(MaterialProp.Id)
            Case MaterialTypeType.RectangularBar
                shapeId = -6
                dimA = Prop(MaterialProp.Recta)
                dimB = Prop(MaterialProp.Rectb)
                dimC = 0
                dimD = 0
            Case MaterialTypeType.RectangularTube
                shapeId = -5
                dimA = Prop(MaterialProp.Recta)
                dimB = Prop(MaterialProp.Rectb)
                dimC = Prop(MaterialProp.RectThickness)
                dimD = 0
            Case MaterialTypeType.CircularBar
                shapeId = -8
                dimA = Prop(MaterialProp.RoundOD) / 2
                dimB = 0
                dimC = 0
                dimD = 0
            Case MaterialTypeType.CircularTube
                shapeId = -7
                dimA = Prop(MaterialProp.RoundOD) / 2
                dimB = Prop(MaterialProp.RoundID) / 2
                dimC = 0
                dimD = 0
            Case Else
                shapeId = 0
                dimA = 0 : dimB = 0 : dimC = 0 : dimD = 0
                Return False
        End Select
        Return True
    End Function

End Class
