''' <summary>
''' A DXF entity that records its layer in a lookup and adds itself to the model using a map from
''' layer names to component numbers.
''' </summary>
Friend Interface IDxfEntity

  Sub AddToModel(model As ModelData, blocks As List(Of DxfBlock), layersToComponents As Dictionary(Of String, Integer))

  Sub DiscoverLayers(layerLookup As Dictionary(Of String, Integer))

End Interface
