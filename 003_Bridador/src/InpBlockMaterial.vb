' Represents a named material block. When added to the model, it creates a material and absorbs
' the property blocks that follow it. The shared block index is advanced in place past each
' following material-property block, and unrecognized blocks are skipped. It stops before the
' first block of any other kind. Export writes only the name parameter.
Imports Bridador.UtilsNS

Class InpBlockMaterial
    Implements IInpBlock

    Dim Name As String
    Const ParamNAME = "NAME"

    Public ReadOnly Property LineNumber As Integer Implements IInpBlock.LineNumber

    Sub New(ByVal rawBlock As InpRawBlock)
        _LineNumber = rawBlock.LineNumber
        rawBlock.CompleteParameterNames(ParamNAME)
        Name = rawBlock(ParamNAME)
    End Sub
    Sub New(ByVal name As String)
        Me.Name = name
    End Sub


#Region "Export"
    Public Sub AddToInpModel(model As InpModel, blocks As IList(Of IInpBlock), ByRef blockIndex As Integer) Implements IInpBlock.AddToInpModel
        Dim material As InpMaterial
        material = model.CreateMaterial(Me.Name)
        ' For blocks [Material, Density, Unrecognized, Step] starting at index 0: Density is added
        ' at 1, index 2 is skipped, and at 3 the index steps back to 2. At the list's end, the
        ' index is left on the last block.
        While blockIndex < blocks.Count - 1
            blockIndex += 1
            If TypeOf blocks(blockIndex) Is IInpMaterialProperty Then
                material.AddBlock(CType(blocks(blockIndex), IInpMaterialProperty))
            ElseIf TypeOf blocks(blockIndex) Is InpBlockUnrecognized Then
                ''PASS
            Else
                ' Steps back so the index points at the last block this material consumed, leaving
                ' the non-property block for the caller to handle.
                blockIndex = blockIndex - 1
                Return
            End If
        End While
    End Sub

    Public Shared Function KeyWord() As String
        Return "MATERIAL"
    End Function

    ReadOnly Property BlockKeyword As String Implements IInpBlock.Keyword
        Get
            Return KeyWord()
        End Get
    End Property

    Public Function ErrorMessages() As IEnumerable(Of String) Implements IInpBlock.ErrorMessages
        'no errors
        Return New List(Of String)
    End Function

    Public Sub FillRawBlock(rawBlock As InpRawBlock) Implements IInpBlock.FillRawBlock
        rawBlock.Parameters(ParamNAME) = Name
    End Sub
#End Region

End Class
