' Parses NAME=Value lines into a dictionary keyed by name, then offers lookup by name, the list of
' names and a text dump in the same form.
Option Strict On
Option Explicit On
''' <summary>Tracks a list of NAME=Value environment variables for debugging.</summary>
Friend Class EnvironmentVariableList
    Private Readonly NamesValues As New Dictionary(Of String, String)

    Public Sub New(ByVal multilineText As String)
        ' Splitting on both CR and LF with empty entries removed means a CRLF pair produces no
        ' blank line.
        Dim lines() As String = multilineText.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        For Each line As String In lines
            ' Limiting the split to two parts keeps any later equals signs in the value, so "A =
            ' x=1" gives name "A" and value "x=1". Lines without "=" are skipped.
            Dim parts() As String = line.Split(New Char() {"="c}, 2)
            If parts.Length >= 2 Then
                ' A repeated name overwrites the earlier value.
                NamesValues(parts(0).Trim()) = parts(1).Trim()
            End If
        Next
    End Sub

    Public Overrides Function ToString() As String
        Dim result As New Text.StringBuilder
        For Each name As String In NamesValues.Keys
            result.Append(name)
            result.Append("=")
            result.Append(NamesValues(name))
            result.Append(vbCrLf)
        Next

        Return result.ToString()
    End Function

    Public Function Names() As IEnumerable(Of String)
        Return NamesValues.Keys
    End Function

    Public Function Value(ByVal name As String) As String
        ' An unknown name makes the dictionary indexer throw KeyNotFoundException.
        Return NamesValues(name)
    End Function
End Class
