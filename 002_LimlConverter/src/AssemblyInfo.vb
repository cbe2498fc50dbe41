Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

' The following GUID is for the ID of the typelib if this project is exposed to COM
<Assembly: Guid("d5e56b2c-3762-467d-a1ff-fc9eea19ada0")> 


<Assembly: InternalsVisibleTo("LimlGraphicsClientServer,PublicKey=" & _
  "00240000048000009400000006020000002400005253413100040000010001004707c18d6b471b" & _
  "4e01ee4aec608731f5b36c3eec4427e3a119a64f08de086bd0f40ab7e2ccd2a2580a6253fb211ac" & _
  "d29708e082e1d53a087c9f4dab34eb95bb4b6713db1172699717e6ed6a0ae48d26833d6446ce8634" & _
  "80a5c0cb7eeb7136a5470e34d12ad5f0b39b8ccddffd6ce8e0aff39005f8927de97f8feb4b17ed58" & _
  "d3")>
