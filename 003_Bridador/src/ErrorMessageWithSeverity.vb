''' <summary>
''' Pairs an error message with its severity so both travel as one value.
''' </summary>
Public Structure ErrorMessageWithSeverity
    Public Message As String
    Public Severity As ErrorSeverity
    Public Sub New(message As String, severity As ErrorSeverity)
        Me.Message = message
        Me.Severity = severity
    End Sub
End Structure
