' Holds one conversion message and flags it as a warning or an error. Both formatters put a
' matching header before the text.
Option Compare Binary

Friend Class ErrorMessage

    Public ReadOnly Text As String
    Public ReadOnly Warning As Boolean

    Public Sub New(text As String, Optional warning As Boolean = False)
        Me.Text = text
        Me.Warning = warning
    End Sub

    Public Overrides Function ToString() As String
        If Warning Then
            Return "Warning: " & Text
        Else
            Return "Error: " & Text
        End If
    End Function

    ''' <summary>
    ''' Gives the same text as ToString, but with a longer header that names inp file generation.
    ''' </summary>
    Public Function ToStringLongHeader() As String
        If Warning Then
            Return "Warning generating inp file: " & Text
        Else
            Return "Error generating inp file: " & Text
        End If
    End Function
End Class
