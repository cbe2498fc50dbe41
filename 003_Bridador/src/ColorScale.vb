''' <summary>
''' The colours of contour plots: maps a fraction of the plotted range (0 at the minimum, 1 at
''' the maximum) to a colour of the chosen spectrum, smoothly or in bands.
''' </summary>
Friend Class ColorScale

    ''' <summary>
    ''' The spectra, in the order of the options on the contour plot page of the options dialog.
    ''' </summary>
    Public Enum Spectrum
        Rainbow = 0
        Temperature = 1
        RedBlue = 2
        GreyScale = 3
        Custom = 4
        Magma = 5
        Inferno = 6
        Plasma = 7
        Viridis = 8
        Turbo = 9
    End Enum

    ''' <summary>
    ''' One of the Spectrum values.
    ''' </summary>
    Public Property ColorSpectrum As Integer = Spectrum.Rainbow

    ''' <summary>
    ''' The colours of the Custom spectrum, from the minimum to the maximum.
    ''' </summary>
    Public Property CustomColors As New ColorList

    ''' <summary>
    ''' The colour (ARGB) of fraction, which is clamped to 0…1. With banded the range is cut into
    ''' numberOfColors bands of one colour each; legacyBanded takes each band's colour from the
    ''' middle of the band, otherwise the bands run from the very first colour of the spectrum
    ''' to the very last. Without either the colour follows the fraction smoothly. The spectrum
    ''' runs backwards for the factor of safety (invertColorsVar), where low values matter.
    ''' </summary>
    Public Function ColorOf(ByVal fraction As Double, ByVal banded As Boolean, ByVal invertColorsVar As FieldVariableType, ByVal legacyBanded As Boolean, ByVal numberOfColors As Integer) As Integer
        If Double.IsNaN(fraction) Then fraction = 0
        fraction = Math.Min(Math.Max(fraction, 0), 1)
        If IsInverted(invertColorsVar) Then fraction = 1 - fraction
        If (banded Or legacyBanded) AndAlso numberOfColors > 0 Then
            Dim band = Math.Min(CInt(Math.Floor(fraction * numberOfColors)), numberOfColors - 1)
            If legacyBanded Then
                fraction = (band + 0.5) / numberOfColors
            ElseIf numberOfColors = 1 Then
                fraction = 0.5
            Else
                fraction = band / (numberOfColors - 1)
            End If
        End If
        Return Interpolate(SpectrumColors(), fraction).ToArgb()
    End Function

    Private Shared Function IsInverted(fieldVariable As FieldVariableType) As Boolean
        Return FieldVariableNames.BaseVariableId(fieldVariable) = FieldVariableType.FactorOfSafety
    End Function

    ''' <summary>
    ''' The colour at fraction along colors, equally spaced from 0 to 1, mixed linearly between
    ''' neighbours.
    ''' </summary>
    Private Shared Function Interpolate(colors As IList(Of Color), fraction As Double) As Color
        If colors.Count = 1 Then Return colors(0)
        Dim position = fraction * (colors.Count - 1)
        Dim lower = Math.Min(CInt(Math.Floor(position)), colors.Count - 2)
        Dim t = position - lower
        Dim a = colors(lower), b = colors(lower + 1)
        Return Color.FromArgb(255, Mix(a.R, b.R, t), Mix(a.G, b.G, t), Mix(a.B, b.B, t))
    End Function

    Private Shared Function Mix(a As Integer, b As Integer, t As Double) As Integer
        Return CInt(Math.Round(a + (b - a) * t))
    End Function

    Private Function SpectrumColors() As IList(Of Color)
        Select Case CType(ColorSpectrum, Spectrum)
            Case Spectrum.Temperature : Return TemperatureColors
            Case Spectrum.RedBlue : Return RedBlueColors
            Case Spectrum.GreyScale : Return GreyColors
            Case Spectrum.Custom
                If CustomColors IsNot Nothing AndAlso CustomColors.Count > 0 Then
                    Return CustomColors.Select(Function(c) c.GetValue).ToList()
                End If
                Return RainbowColors
            Case Spectrum.Magma : Return Hex("000004", "1C1044", "4F127B", "812581", "B5367A", "E55064", "FB8761", "FEC287", "FCFDBF")
            Case Spectrum.Inferno : Return Hex("000004", "1F0C48", "550F6D", "88226A", "BA3655", "E35933", "F98C0A", "F9C932", "FCFFA4")
            Case Spectrum.Plasma : Return Hex("0D0887", "4C02A1", "7E03A8", "A92395", "CC4778", "E56B5D", "F89441", "FDC328", "F0F921")
            Case Spectrum.Viridis : Return Hex("440154", "472D7B", "3B528B", "2C728E", "21918C", "28AE80", "5EC962", "ADDC30", "FDE725")
            Case Spectrum.Turbo : Return Hex("30123B", "4662D7", "36AAF9", "1AE4B6", "72FE5E", "C8EF34", "FABA39", "F66B19", "CA2A04", "7A0403")
            Case Else : Return RainbowColors
        End Select
    End Function

    Private Shared Function Hex(ParamArray rgb() As String) As List(Of Color)
        Return rgb.Select(Function(s) Color.FromArgb(255, Convert.ToInt32(s.Substring(0, 2), 16), Convert.ToInt32(s.Substring(2, 2), 16), Convert.ToInt32(s.Substring(4, 2), 16))).ToList()
    End Function

    Private Shared ReadOnly RainbowColors As Color() = {Color.Blue, Color.Cyan, Color.Lime, Color.Yellow, Color.Red}
    Private Shared ReadOnly TemperatureColors As Color() = {Color.Black, Color.FromArgb(255, 180, 0, 0), Color.Red, Color.Orange, Color.Yellow, Color.White}
    Private Shared ReadOnly RedBlueColors As Color() = {Color.Blue, Color.White, Color.Red}
    Private Shared ReadOnly GreyColors As Color() = {Color.Black, Color.White}

End Class
