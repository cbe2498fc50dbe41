''' <summary>
''' A step-level block that converts itself into the model, given its step and dimension count.
''' </summary>
Friend Interface IInpStepBlock

  Sub ToModel(model As ModelData, inpModel As InpModel, dimensions As Integer, stepObj As InpStep, conversionErrors As IList(Of String))

End Interface
