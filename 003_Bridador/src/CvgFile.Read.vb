Partial Friend Class CvgFile

  ''' <summary>
  ''' Reads the solver's convergence file: after the column headings, one line per iteration with
  ''' step, increment, attempt, iteration, contact elements, then the residual force, displacement
  ''' correction, residual flux and temperature correction in percent. A file that can't be read
  ''' gives no records and ReadError.
  ''' </summary>
  Public Sub New(ByVal fileName As String)
    Records = New List(Of CvgRecord)
    Try
      For Each line In IO.File.ReadLines(fileName)
        Dim tokens As String() = line.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
        Dim number As Integer
        ' Heading lines start with a word; data lines with nine numbers.
        If tokens.Length < 9 OrElse Not Integer.TryParse(tokens(0), number) Then Continue For
        Dim record As New CvgRecord
        record.StepNumber = number
        record.IncNumber = CommonUtilities.ValInt(tokens(1))
        record.AttNumber = CommonUtilities.ValInt(tokens(2))
        record.IterNumber = CommonUtilities.ValInt(tokens(3))
        record.NumContactElements = CommonUtilities.ValInt(tokens(4))
        record.ResidualForce = CommonUtilities.ValDbl(tokens(5))
        record.CorrDisplacement = CommonUtilities.ValDbl(tokens(6))
        record.ResidualFlux = CommonUtilities.ValDbl(tokens(7))
        record.CorrTemperature = CommonUtilities.ValDbl(tokens(8))
        Records.Add(record)
      Next
    Catch ex As IO.IOException
      ReadError = True
    End Try
  End Sub

End Class
