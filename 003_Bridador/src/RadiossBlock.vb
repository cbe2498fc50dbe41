''' <summary>
''' Collects fixed-width fields into a text block that starts with the keyword. Add appends each
''' field and inserts a line break exactly when the current line reaches 100 characters, throwing if
''' a field would run past 100. NumLines counts the lines that fields have started. GetBlock always
''' ends the block with a line break.
''' </summary>
Class RadiossBlock
    Private Keyword As String
    Private Content As New System.Text.StringBuilder
    Private LinePosition As Integer = 0
    Private _NumLines As Integer = 0
    Sub New(keyword As String)
        Me.Keyword = keyword
    End Sub
    Public Sub Add(field As String)
        Content.Append(field)
        If LinePosition = 0 Then _NumLines += 1
        LinePosition += field.Length
        If LinePosition = 100 Then
            Content.Append(vbCrLf)
            LinePosition = 0
        ElseIf LinePosition > 100 Then
            Throw New Exception("Line too long adding field. """ & field & """")
        End If
    End Sub

    Public Function GetBlock() As String
        Dim result = Content.ToString
        If Not result.EndsWith(vbCrLf) Then
            Return Keyword & vbCrLf & result.ToString & vbCrLf
        Else
            Return Keyword & vbCrLf & result.ToString
        End If
    End Function

    Public ReadOnly Property NumLines As Integer
        Get
            Return _NumLines
        End Get
    End Property
End Class
