Class F06Common

  ''' <summary>
  ''' Extracts a Double-precision number from a line of text.  startIndex1 refers to the
  ''' first character of the line and is 1-based.  If the text is not already in
  ''' exponential form but has a decimal point followed by a - or + sign, an E is inserted
  ''' before that sign.
  ''' </summary>
  ''' <param name="line">Line of text that contains the number we want.</param>
  ''' <param name="startIndex1">1-based index of the first character of the number in line.</param>
  ''' <param name="length">Length of the text containing the number.</param>
  ''' <returns>Double-precision value parsed from that text.</returns>
  Public Shared Function Number(line As String, startIndex1 As Integer, length As Integer) As Double
    Dim text As String = Substring(line, startIndex1, length)
    ' Example: ' -1.234567-05' becomes ' -1.234567E-05'. The search starts at the decimal point,
    ' so a leading minus sign is never taken as an exponent.
    If Not (text.Contains("E") Or text.Contains("e")) Then
      Dim indexOfDecimalPoint As Integer = text.IndexOf(".")
      If indexOfDecimalPoint >= 0 Then
        Dim indexOfNegativeChar As Integer = text.IndexOf("-", indexOfDecimalPoint)
        If indexOfNegativeChar = -1 Then indexOfNegativeChar = text.IndexOf("+", indexOfDecimalPoint)
        If indexOfNegativeChar >= 0 Then text = text.Insert(indexOfNegativeChar, "E")
      End If
    End If
    Dim result As Double
    ' Blank or clipped text fails to parse and throws. A field read past the end of a short line
    ' is an error, not zero.
    If Not Double.TryParse(text, System.Globalization.NumberStyles.Float Or System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture, result) Then
      Throw New Exception("Cannot parse number at position " & startIndex1 & " of line" & vbCrLf & line)
    End If
    Return result
  End Function

  ''' <summary>
  ''' 1-based substring clipped to the line. With a 10-character line, (8, 5) returns characters
  ''' 8-10 and (12, 5) returns an empty string.
  ''' </summary>
  Public Shared Function Substring(theString As String, startIndex1 As Integer, length As Integer) As String
    If theString.Length >= startIndex1 + length - 1 Then
      Return theString.Substring(startIndex1 - 1, length)
    ElseIf theString.Length >= startIndex1 Then
      Return theString.Substring(startIndex1 - 1)
    Else
      Return ""
    End If
  End Function

  ''' <summary>
  ''' Packs element id, corner and surface position into one integer key. Decoding holds only for
  ''' corner 0-9, bottomTop -1 to 1 and a non-negative id. Example: (7, 2, 1) gives 210 + 6 + 1 + 1
  ''' = 218, which decodes back to 7, 2 and 1.
  ''' </summary>
  Public Structure ElemNodePos
    Private Value As Integer
    Sub New(elemId As Integer, corner As Integer, bottomTop As Integer)
      ' 30 * elemId overflows Int32 for ids above 71,582,787.
      Me.Value = 30 * elemId + 3 * corner + bottomTop + 1
    End Sub

    Public ReadOnly Property ElemId As Integer
      Get
        Return Me.Value \ 30
      End Get
    End Property

    Public ReadOnly Property Corner As Integer
      Get
        Return ((Me.Value - ElemId * 30)) \ 3
      End Get
    End Property

    Public ReadOnly Property BottomTop As Integer
      Get
        Return Me.Value - ElemId * 30 - Corner * 3 - 1
      End Get
    End Property
  End Structure

End Class
