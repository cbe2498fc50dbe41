''' <summary>
''' Builds one bulk-data entry as text in the wide layout: the name plus an asterisk, padded to 8
''' characters, then values right-aligned in 16-character fields, four per line. Every Add call ends
''' in AddStringField. Once a line holds four fields, the next field first closes the line with an
''' asterisk marker and opens a continuation line with the same marker. Reals drop the E from their
''' exponent and lose one decimal if still over 16 characters. Names over 7 or fields over 16
''' characters throw. Complete pads an odd line count with blank fields, so the text ends on a full,
''' even-numbered line.
''' </summary>
Friend Class BdfEntryLarge : Implements IBdfEntry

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
            Throw New Exception("E614256")
        End If
        _EntryName = name
        Content.Append((_EntryName + "*").PadRight(8))
        ColumnNumber = 2
        _NumLines = 1
    End Sub

    Public Sub AddIntField(ByVal value As Integer) Implements IBdfEntry.AddIntField
        Me.AddStringField(value.ToString("D"))
    End Sub

    Public Sub AddRealField(ByVal value As Double) Implements IBdfEntry.AddRealField
        Dim valueString = value.ToString(" 0.0#########E+00;-0.0#########E+00")
        valueString = valueString.Replace("E", "")
        If (valueString.Length > 16) Then
            valueString = value.ToString(" 0.0########E+00;-0.0########E+00")
            valueString = valueString.Replace("E", "")
        End If
        Me.AddStringField(valueString)
    End Sub

    Public Sub AddStringField(ByVal field As String) Implements IBdfEntry.AddStringField
        If (field.Length > 16) Then
            Throw New Exception("E614257")
        End If
        If (ColumnNumber = 6) Then
            Content.Append("*       ")
            Content.Append(vbCrLf)
            Content.Append("*       ")
            ColumnNumber = 2
            _NumLines += 1
        End If
        Content.Append(field.PadLeft(16))
        ColumnNumber += 1
    End Sub

    Public Function Complete() As String Implements IBdfEntry.Complete
        If (_NumLines Mod 2 = 1) Then
            For i = ColumnNumber To 9
                Me.AddStringField("")
            Next

        End If
        Return Content.ToString & vbCrLf
    End Function
End Class
