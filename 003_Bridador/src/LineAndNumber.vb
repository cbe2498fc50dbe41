''' <summary>
''' Pairs a line number with its text; when constructed through New, a Nothing text is stored as an
''' empty string.
''' </summary>
Friend Structure LineAndNumber
    Public LineNo As Integer
    Public Text As String
    Sub New(ByVal lineNumber As Integer, ByVal lineText As String)
        Me.LineNo = lineNumber
        If lineText Is Nothing Then
            Me.Text = ""
        Else
            Me.Text = lineText
        End If
    End Sub
End Structure
