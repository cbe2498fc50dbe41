Partial Class MaterialProperties

    ''' <summary>
    ''' Native thickness of a laminate layer, numbered from 1. A layer past NumberOfLayers gives 0.
    ''' </summary>
    Public ReadOnly Property Thickness(ByVal layerNum As Integer) As Double
        Get
            If layerNum <= NumberOfLayers Then
                Return LaminateLengthUnit.ConvertToNative(UserLayerValue(LayerPropertyId.Thickness, layerNum))
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Native fibre angle of a laminate layer, numbered from 1. A layer past NumberOfLayers gives 0.
    ''' </summary>
    Public ReadOnly Property FibreAngle(ByVal layerNum As Integer) As Double
        Get
            If layerNum <= NumberOfLayers Then
                Return LaminateAngleUnit.ConvertToNative(UserLayerValue(LayerPropertyId.Angle, layerNum))
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' True when the layers mirror about the mid-plane: layer k and layer n + 1 - k hold the same
    ''' thickness, angle and moduli. For example angles 0, 45, 45, 0 are symmetric and 0, 45, 0, 45
    ''' are not. A single layer, or none, is symmetric.
    ''' </summary>
    Public Function SymmetricLaminate() As Boolean
        Dim n As Integer = NumberOfLayers
        For k = 1 To n \ 2
            For valueId As LayerPropertyId = LayerPropertyId.Thickness To LayerPropertyId.Max
                If UserLayerValue(valueId, k) <> UserLayerValue(valueId, n + 1 - k) Then Return False
            Next
        Next
        Return True
    End Function

End Class
