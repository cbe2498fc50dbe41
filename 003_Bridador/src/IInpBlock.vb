''' <summary>
''' A parsed input block with its keyword, line number and errors; because blockIndex is ByRef,
''' AddToInpModel can move it past the blocks it consumes.
''' </summary>
Friend Interface IInpBlock

  Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer)

  Sub FillRawBlock(rawBlock As InpRawBlock)

  Function ErrorMessages() As IEnumerable(Of String)

  ReadOnly Property LineNumber As Integer

  ReadOnly Property Keyword As String

End Interface
