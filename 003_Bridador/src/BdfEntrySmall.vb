''' <summary>
''' Builds one bulk-data entry as text in the narrow layout: the name padded to 8 characters, then
''' values right-aligned in 8-character fields, eight per line. AddStringField does all appending,
''' and a ninth field on a line first adds a plus marker, a line break and a plus-marked
''' continuation line. Reals lose their E; 1.234E+10 first formats to 10 characters, so it is redone
''' as 1.23E+10 and written as 1.23+10. Names over 7 or fields over 8 characters throw, and Complete
''' only appends a line break.
''' </summary>
Friend Class BdfEntrySmall : Implements IBdfEntry

    Public ReadOnly Property EntryName As String Implements IBdfEntry.EntryName
        Get
            Return _EntryName
        End Get
    End Property
    Private ReadOnly _EntryName As String
    Private Content As New System.Text.StringBuilder
    Private ColumnNumber As Integer
    Private _NumLines As Integer

    Public Sub New(ByVal name As String)
        If (name.Length > 7) Then
            Throw New Exception("E614257")
        End If
        _EntryName = name
        Content.Append(_EntryName.PadRight(8))
        ColumnNumber = 2
        _NumLines = 1
    End Sub

    Public Sub AddIntField(ByVal value As Integer) Implements IBdfEntry.AddIntField
        Me.AddStringField(value.ToString("D"))
    End Sub

    Public Sub AddRealField(ByVal value As Double) Implements IBdfEntry.AddRealField
        Dim valueString = value.ToString(" 0.0##E+0;-0.0##E+0")
        If (valueString.Length = 10) Then
            valueString = value.ToString(" 0.0#E+00;-0.0#E+00")
        ElseIf (valueString.Length = 11) Then
            valueString = value.ToString(" 0.0E+000;-0.0E+000")
        End If
        valueString = valueString.Replace("E", "")
        Me.AddStringField(valueString)
    End Sub

    Public Sub AddStringField(ByVal field As String) Implements IBdfEntry.AddStringField
        If (field.Length > 8) Then
            Throw New Exception("E614258")
        End If
        If (ColumnNumber = 10) Then
            Content.Append("+       ")
            Content.Append(vbCrLf)
            Content.Append("+       ")
            ColumnNumber = 2
            _NumLines += 1
        End If
        Content.Append(field.PadLeft(8))
        ColumnNumber += 1
    End Sub

    Public Function Complete() As String Implements IBdfEntry.Complete
        Return Content.ToString.ToString & vbCrLf
    End Function
End Class
