''' <summary>
''' Wraps a MaterialProperties object so callers always have a material to query, even when they
''' were given Nothing. A Nothing input is replaced with a default MaterialProperties and flagged,
''' so IsNothing and ToString can tell it apart from a real material. The type, indexed values and
''' name are read straight from the wrapped object. Section area, perimeter and thickness are
''' derived from those values according to the geometric and mechanical type. Area is computed by
''' BeamShapes.Shape_Area, while perimeter and thickness are computed here.
''' </summary>
Class MaterialWrapper
  Public ActualMaterial As MaterialProperties
  Private NotARealMaterial As Boolean

#Region "Constructors"

  Public Sub New(ByVal materialObject As MaterialProperties)
    ' The substitute object lets every pass-through property read from ActualMaterial without a
    ' null check; NotARealMaterial records that the substitution happened.
    If materialObject Is Nothing Then
      ActualMaterial = New MaterialProperties
      NotARealMaterial = True
    Else
      ActualMaterial = materialObject
    End If
  End Sub
#End Region

#Region "Properties passed through from ActualMaterial"
  Public ReadOnly Property GeometricType() As GeometricPropertiesType
    Get
      Return ActualMaterial.GeometricType
    End Get
  End Property

  Public ReadOnly Property MechanicalType() As MechanicalPropertiesType
    Get
      Return ActualMaterial.MechanicalType
    End Get
  End Property

  Public ReadOnly Property EMType() As ElectromagneticPropertiesType
    Get
      Return ActualMaterial.EMType
    End Get
  End Property

  Default Public ReadOnly Property Prop(ByVal PropertyID As MaterialProp) As Double
    Get
      Return ActualMaterial(PropertyID)
    End Get
  End Property

  Public ReadOnly Property Name() As String
    Get
      Return ActualMaterial.Name
    End Get
  End Property

#End Region 'Properties passed through from ActualMaterial

#Region "Calculated properties"

  ''' <summary>
  ''' General sections return their stored Area. Every other supported shape sets a negative shape
  ''' code and four dimensions, in the argument order Shape_Area takes, and falls through to the
  ''' single call at the end. An unrecognised geometric type returns 0 without calling Shape_Area.
  ''' </summary>
  Public Function CalcArea1() As Double
    Dim PropertyType As Integer
    Dim OuterDimension As Double
    Dim InnerDimension As Double
    Dim Thickness3 As Double
    Dim Thickness4 As Double

    Select Case GeometricType
      Case GeometricPropertiesType.UniformGeneralSection
        Return Prop(MaterialProp.Area)
      Case GeometricPropertiesType.UniformCircularTube
        PropertyType = -7
        ' Diameters are halved into radii, so OD 100 and ID 80 pass 50 and 40 in the last two
        ' slots, with both thickness slots 0.
        OuterDimension = Prop(MaterialProp.RoundOD) / 2
        InnerDimension = Prop(MaterialProp.RoundID) / 2
        Thickness3 = 0
        Thickness4 = 0
      Case GeometricPropertiesType.CircularBar
        PropertyType = -8
        ' For a solid bar the radius goes in the first slot (Thickness4), unlike the tube, which
        ' uses the last two slots.
        Thickness4 = Prop(MaterialProp.RoundOD) / 2
        Thickness3 = 0
        InnerDimension = 0
        OuterDimension = 0
      Case GeometricPropertiesType.CSection
        PropertyType = -1
        Thickness4 = Prop(MaterialProp.Ca)
        Thickness3 = Prop(MaterialProp.Cb)
        InnerDimension = Prop(MaterialProp.Cc)
        OuterDimension = Prop(MaterialProp.Cd)
      Case GeometricPropertiesType.ISection
        PropertyType = -4
        Thickness4 = Prop(MaterialProp.Ia)
        Thickness3 = Prop(MaterialProp.Ib)
        InnerDimension = Prop(MaterialProp.Ic)
        OuterDimension = Prop(MaterialProp.Id)
      Case GeometricPropertiesType.LSection
        PropertyType = -3
        Thickness4 = Prop(MaterialProp.La)
        Thickness3 = Prop(MaterialProp.Lb)
        InnerDimension = Prop(MaterialProp.Lc)
        OuterDimension = 0
      Case GeometricPropertiesType.TSection
        PropertyType = -2
        Thickness4 = Prop(MaterialProp.Ta)
        Thickness3 = Prop(MaterialProp.Tb)
        InnerDimension = Prop(MaterialProp.Tc)
        OuterDimension = Prop(MaterialProp.Td)
      Case GeometricPropertiesType.RectangularBar
        PropertyType = -6
        Thickness4 = Prop(MaterialProp.Recta)
        Thickness3 = Prop(MaterialProp.Rectb)
        InnerDimension = 0
        OuterDimension = 0
      Case GeometricPropertiesType.RectangularTube
        PropertyType = -5
        Thickness4 = Prop(MaterialProp.Recta)
        Thickness3 = Prop(MaterialProp.Rectb)
        InnerDimension = Prop(MaterialProp.RectThickness)
        OuterDimension = 0
      Case Else
        Return 0
    End Select

    Return BeamShapes.Shape_Area(PropertyType, Thickness4, Thickness3, InnerDimension, OuterDimension)

  End Function

  Public Function CalcArea2() As Double
    ' Gives exactly the CalcArea1 result; no second area is derived.
    Return CalcArea1()
  End Function

  ''' <summary>
  ''' Computed directly from the stored dimensions, with no call to BeamShapes. Unrecognised types
  ''' give 0. For a circular tube the inner and outer circumferences are added: OD 10 and ID 8 give
  ''' π·18 ≈ 56.5.
  ''' </summary>
  Public Function CalcPerimeter1() As Double
    Select Case GeometricType
      Case GeometricPropertiesType.UniformGeneralSection
        Return Prop(MaterialProp.Perimeter)
      Case GeometricPropertiesType.UniformCircularTube
        Return Math.PI * Prop(MaterialProp.RoundOD) + Math.PI * Prop(MaterialProp.RoundID)
      Case GeometricPropertiesType.CircularBar
        Return Math.PI * Prop(MaterialProp.RoundOD)
      Case GeometricPropertiesType.CSection
        ' The +2·Cc and −2·Cc terms cancel, so this reduces to 4·Ca + 2·Cb − 2·Cd; Ca 100, Cb 50,
        ' Cd 10 gives 480.
        Return 2 * Prop(MaterialProp.Ca) + Prop(MaterialProp.Cb) + 2 * Prop(MaterialProp.Cc) + _
        Prop(MaterialProp.Cb) - 2 * Prop(MaterialProp.Cc) + 2 * (Prop(MaterialProp.Ca) - Prop(MaterialProp.Cd))
      Case GeometricPropertiesType.ISection
        Return 2 * Prop(MaterialProp.Ib) + 2 * Prop(MaterialProp.Ia) + 2 * (Prop(MaterialProp.Ib) - Prop(MaterialProp.Id))
      Case GeometricPropertiesType.LSection
        Return 2 * Prop(MaterialProp.La) + 2 * Prop(MaterialProp.Lb)
      Case GeometricPropertiesType.TSection
        Return 2 * Prop(MaterialProp.Ta) + 2 * Prop(MaterialProp.Tc) + 2 * Prop(MaterialProp.Td)
      Case GeometricPropertiesType.RectangularBar
        Return 2 * Prop(MaterialProp.Recta) + 2 * Prop(MaterialProp.Rectb)
      Case GeometricPropertiesType.RectangularTube
        ' Outer perimeter plus inner perimeter, with the wall thickness taken twice off each side:
        ' a 100, b 50, wall 5 gives 300 + 180 + 80 = 560.
        Return 2 * Prop(MaterialProp.Recta) + 2 * Prop(MaterialProp.Rectb) + _
        2 * (Prop(MaterialProp.Recta) - 2 * Prop(MaterialProp.RectThickness)) + _
        2 * (Prop(MaterialProp.Rectb) - 2 * Prop(MaterialProp.RectThickness))
      Case Else
        Return 0
    End Select
  End Function

  ''' <summary>
  ''' Non-laminates count as a single layer, which lets CalcThickNess and ThickNess be used without
  ''' checking the type.
  ''' </summary>
  Public ReadOnly Property NumberOfLayers() As Integer
    Get
      If MechanicalType = MechanicalPropertiesType.Laminate Then
        Return ActualMaterial.NumberOfLayers
      Else
        Return 1
      End If
    End Get
  End Property

  ''' <summary>
  ''' Outside laminates LayerNum is ignored and the first geometric value is returned for any layer.
  ''' </summary>
  Public ReadOnly Property ThickNess(ByVal LayerNum As Integer) As Double
    Get
      If MechanicalType = MechanicalPropertiesType.Laminate Then
        Return ActualMaterial.Thickness(LayerNum)
      Else
        Return Prop(MaterialProp.FirstGeometric)
      End If
    End Get
  End Property

  ''' <summary>
  ''' For laminates, layers 1 to NumberOfLayers are summed (0.5, 0.5 and 1.0 give 2.0). For plates
  ''' the first geometric value is used. Any other combination returns the implicit default of 0.
  ''' </summary>
  Public ReadOnly Property CalcThickNess() As Double
    Get
      If MechanicalType = MechanicalPropertiesType.Laminate Then
        Dim LayerNum As Integer
        For LayerNum = 1 To NumberOfLayers
          CalcThickNess += ThickNess(LayerNum)
        Next LayerNum
      ElseIf GeometricType = GeometricPropertiesType.Plate Then
        CalcThickNess = Prop(MaterialProp.FirstGeometric)
      End If
    End Get
  End Property

  Public ReadOnly Property IsNothing() As Boolean
    Get
      Return NotARealMaterial
    End Get
  End Property

  Public Overrides Function ToString() As String
    ' A placeholder material shows as an empty string, not the name of the default object.
    If IsNothing() Then
      Return ""
    Else
      Return Name
    End If
  End Function
#End Region
End Class
