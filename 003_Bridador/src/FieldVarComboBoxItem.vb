''' <summary>
''' Pairs display text with a FieldVariableType value. ToString returns only the text, so lists that
''' show items through ToString display it while the item still carries the value.
''' </summary>
Class FieldVarComboBoxItem
    Public Text As String
    Public FieldVariableId As FieldVariableType
    Public Sub New(textValue As String, fieldVariableIdValue As FieldVariableType)
        Me.Text = textValue
        Me.FieldVariableId = fieldVariableIdValue
    End Sub

    Public Overrides Function ToString() As String
        Return Text
    End Function
End Class
