''' <summary>
''' Collects fields into fixed 100-character lines under a keyword header and renders them as one
''' text block. Add throws if a field would cross the line end, and GetBlock returns the text
''' gathered so far.
''' </summary>
Friend Class StarterBlock
    ' represents a keyword+content pair in a literal starter file target (fbd, rbd etc)

    Public ReadOnly Keyword As String
    Private ReadOnly KeywordSuffix As String
    Private Content As New Text.StringBuilder
    Private LinePosition As Integer = 0
    Private _NumLines As Integer = 0

    Public Sub New(ByVal keyword As String, Optional ByVal keywordSuffix As String = Nothing)
        Me.Keyword = keyword
        Me.KeywordSuffix = keywordSuffix
    End Sub

    ''' <summary>
    ''' For example, ten 10-character fields fill a line and add a CRLF, while a 10-character field
    ''' at position 95 throws. NumLines grows when a field starts a new line.
    ''' </summary>
    Public Sub Add(ByVal field As String)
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
        Dim suffix As String
        If String.IsNullOrEmpty(KeywordSuffix) Then
            suffix = ""
        Else
            suffix = "/" & KeywordSuffix
        End If

        ' The header is the keyword plus "/" and the suffix when one is given, and a final CRLF is
        ' added only if missing.
        Dim s As String = Keyword & suffix & vbCrLf & Content.ToString
        If s.EndsWith(vbCrLf) Then Return s
        Return s & vbCrLf
    End Function

    Public ReadOnly Property NumLines() As Integer
        Get
            Return _NumLines
        End Get
    End Property
End Class
