Imports System.IO

''' <summary>
''' Writes a matrix, stored in compressed rows (a symmetric one as its upper triangle), to a text file as
''' the export settings ask: every entry row by row (dense), or one "row, column, value" line per
''' nonzero entry of the whole matrix (sparse). Rows and columns are the 1-based global DOFs.
''' </summary>
Friend Class ExportMatrixWriter

    ''' <summary>
    ''' ia holds, for each row, the 1-based position of its first stored entry in ja and a, with one
    ''' more element after the last row. ja holds the 1-based columns. getValue reads any entry.
    ''' </summary>
    Public Shared Sub WriteMatrixToFile(totalDofs As Integer, ia As Integer(), ja As Integer(), a As Double(), getValue As DelegateTwoIntegersToDouble, path As String, exporter As ExportOnSolve)
        Dim culture As Globalization.CultureInfo = exporter.Culture
        ' The field separator follows the number format, so a decimal comma never splits a value.
        Dim separator As String = culture.TextInfo.ListSeparator
        Using writer As New StreamWriter(path, False)
            If exporter.Dense Then
                Dim line As New Text.StringBuilder
                For row = 1 To totalDofs
                    line.Clear()
                    For col = 1 To totalDofs
                        If col > 1 Then line.Append(separator)
                        line.Append(getValue(row, col).ToString(culture))
                    Next
                    writer.WriteLine(line.ToString)
                Next
            Else
                Dim stored As New HashSet(Of Tuple(Of Integer, Integer))
                For row = 1 To totalDofs
                    For k = ia(row - 1) To ia(row) - 1
                        stored.Add(Tuple.Create(row, ja(k - 1)))
                    Next
                Next
                ' A symmetric matrix stores only its upper triangle, so an entry whose mirror is not
                ' stored also gives the mirror, read through getValue.
                Dim entries As New List(Of Tuple(Of Integer, Integer, Double))
                For Each position In stored
                    Dim value As Double = getValue(position.Item1, position.Item2)
                    If value <> 0 Then entries.Add(Tuple.Create(position.Item1, position.Item2, value))
                    If Not stored.Contains(Tuple.Create(position.Item2, position.Item1)) Then
                        Dim mirror As Double = getValue(position.Item2, position.Item1)
                        If mirror <> 0 Then entries.Add(Tuple.Create(position.Item2, position.Item1, mirror))
                    End If
                Next
                For Each entry In entries.OrderBy(Function(e) e.Item1).ThenBy(Function(e) e.Item2)
                    writer.WriteLine(entry.Item1.ToString(culture) & separator & entry.Item2.ToString(culture) & separator & entry.Item3.ToString(culture))
                Next
            End If
        End Using
    End Sub

End Class
