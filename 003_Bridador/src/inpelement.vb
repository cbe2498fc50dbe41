' Holds an element type and 28 node link slots, indexed 0 to 27.
Option Compare Binary

Friend Class InpElement
    Public [Type] As InpElementType
    Public Links(27) As Integer

    Public Sub New()
    End Sub

    Public Sub New([type] As InpElementType)
        Me.Type = [type]
    End Sub
End Class
