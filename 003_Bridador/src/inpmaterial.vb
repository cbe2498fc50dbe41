' Collects the property blocks of one material in the order they were added. It can apply each one
' to a model material, or write them after a new material header block.
Option Compare Binary

Friend Class InpMaterial
    Private ReadOnly Properties As New List(Of IInpMaterialProperty)
    Public Sub AddBlock(newBlock As IInpMaterialProperty)
        Properties.Add(newBlock)
    End Sub
    Public Sub ToModel(bridadorMaterial As MaterialProperties, conversionErrors As IList(Of String))
        For Each Prop As IInpMaterialProperty In Properties
            Prop.ToModel(bridadorMaterial, conversionErrors)
        Next
    End Sub
    Public Sub ToInpFile(inpFileTarget As InpFile, name As String)
        inpFileTarget.AddBlock(New InpBlockMaterial(name))
        For Each Prop As IInpMaterialProperty In Properties
            If TypeOf Prop Is IInpBlock Then
                inpFileTarget.AddBlock(CType(Prop, IInpBlock))
            Else
                ' A property can only be written if it is also an inp block. Any other kind stops
                ' writing with an exception.
                Throw New Exception("E229482")
            End If
        Next
    End Sub
End Class
