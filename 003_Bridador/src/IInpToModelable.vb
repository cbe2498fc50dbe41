''' <summary>
''' Converts a parsed item into the model and appends any conversion errors.
''' </summary>
Friend Interface IInpToModelable

  Sub ToModel(model As ModelData, inpModel As InpModel, conversionErrors As IList(Of String))

End Interface
