''' <summary>
''' Copies one parsed material property into MaterialProperties, appending conversion errors.
''' </summary>
Friend Interface IInpMaterialProperty

  Sub ToModel(bridadorMaterial As MaterialProperties, conversionErrors As IList(Of String))

End Interface
