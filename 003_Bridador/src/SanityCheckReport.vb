''' <summary>
''' Renders the proportions of a SanityCheck as a small HTML page, with one heading and one
''' paragraph for each proportion that UsedProportions returns.
''' </summary>
Class SanityCheckReport

    Private Check As SanityCheck

    Public Sub New(check As SanityCheck)
        Me.Check = check
    End Sub

    Public Function GenerateHtml() As String
        Dim sb As New Text.StringBuilder

        sb.AppendLine("<html>")
        sb.AppendLine("<head></head>")
        sb.AppendLine("<body>")

        For Each prop In Check.UsedProportions()
            sb.AppendLine("<h3>" & prop.Name & "</h3>")
            sb.AppendLine("<p>")

            ' Open at the low end reads as smaller than HighObject, open at the high end as bigger
            ' than LowObject; otherwise both names surround Fraction with two decimals, e.g. 0.05.
            If prop.LowObject = SanityCheck.ComparisonObjectType.None Then
                sb.Append("smaller than " & Check.ObjectNames(prop.HighObject))
            ElseIf prop.HighObject = SanityCheck.ComparisonObjectType.None Then
                sb.Append("bigger than " & Check.ObjectNames(prop.LowObject))
            Else
                sb.Append(Check.ObjectNames(prop.LowObject) & "   " & prop.Fraction.ToString("F2") & "   " & Check.ObjectNames(prop.HighObject))
            End If

            sb.AppendLine("</p>")
        Next

        sb.AppendLine("</body>")
        sb.AppendLine("</html>")
        Return sb.ToString
    End Function
End Class
