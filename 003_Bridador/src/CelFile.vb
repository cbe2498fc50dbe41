''' <summary>
''' Reads a .cel file and groups its element lines by elset name.
''' </summary>
''' <remarks></remarks>
Public Class CelFile

    ' The element lines read for each elset name, keyed by the name.
    Private ElsetLines As Dictionary(Of String, List(Of String))

    ''' <summary>
    ''' Reads the given file and records its element lines by elset name.
    ''' </summary>
    ''' <param name="fileName">The name of the file to open</param>
    ''' <remarks></remarks>
    Public Sub New(fileName As String)
        ' Lines come in pairs; if the count is odd, the last unpaired line is ignored.
        Dim g = CommonUtilities.ReadAllLinesSharing(fileName).ToArray
        ElsetLines = New Dictionary(Of String, List(Of String))

        ' Lines come in pairs: a header line holding the elset name, then an element line.
        For i = 0 To g.GetUpperBound(0) - 1 Step 2
            ' The name follows the first 25 characters of the header line.
            Dim name As String = g(i).Substring(25)

            Dim lines As List(Of String)
            ' Repeated names add to one list in file order.
            If Not ElsetLines.TryGetValue(name, lines) Then
                lines = New List(Of String)
                ElsetLines(name) = lines
            End If
            lines.Add(g(i + 1))
        Next
    End Sub
    Public Function ElsetNames() As IEnumerable(Of String)
        Return ElsetLines.Keys
    End Function

    ' Returns the numbers on each element line recorded for the given elset name, without the first number of each line.
    Public Function GetElset(elsetName As String) As List(Of Integer())
        ' An unknown name returns an empty list, not an error.
        Dim Values As New List(Of Integer())

        If ElsetLines.ContainsKey(elsetName) Then
            For Each line In ElsetLines(elsetName)
                Dim words() As String = line.Split(New Char() {","c})
                ' Element line, first number is element number.
                Dim n = words.Length - 1
                ' For "7,1,2,3" this gives {1, 2, 3}; a line with no comma gives an empty array,
                ' and a non-numeric field throws.
                Dim thisLine(n - 1) As Integer
                For i = 1 To n
                    thisLine(i - 1) = CInt(words(i))
                Next
                Values.Add(thisLine)
            Next
        End If
        Return Values
    End Function

End Class
