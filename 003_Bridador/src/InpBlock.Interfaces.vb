Partial Friend Class InpBlock

    ''' <summary>
    ''' A block built for writing holds no read errors.
    ''' </summary>
    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        Return New List(Of String)
    End Function

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber
        Get
            Return FirstLineNo
        End Get
    End Property

    ''' <summary>
    ''' Converting as a material property changes nothing; the block is only written.
    ''' </summary>
    Public Sub ToModel(bridadorMaterial As MaterialProperties, conversionErrors As IList(Of String)) Implements IInpMaterialProperty.ToModel
    End Sub
End Class
