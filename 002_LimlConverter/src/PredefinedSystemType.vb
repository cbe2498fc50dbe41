''' <summary>
''' Unit systems numbered from 0 in pairs, with each plain entry even and its _deg partner the next
''' odd value.
''' </summary>
Public Enum PredefinedSystemType
  SI = 0
  SI_deg
  MmNs
  MmNs_deg
  Mmgs
  Mmgs_deg
  Ips
  Ips_deg
  IpsMass
  IpsMass_deg
  Fps
  Fps_deg
End Enum
