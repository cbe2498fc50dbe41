''' <summary>
''' Bit flags, one per element family, which can be combined; All (&amp;H1FF) sets all nine bits.
''' </summary>
Public Enum ElementType
  Beam = &H1
  Truss = &H2
  SpringDamperGap = &H4
  Resistor = &H8
  Shell = &H10
  Continuum = &H20
  DCBeam = &H40
  SixDofSpring = &H80
  Other = &H100
  All = &H1FF
End Enum
